' Builds a report file in HTML, CSV or Excel form from one of three sources: a grid held in the
' export settings, a query against an Access database file through the Jet OLE DB provider, or a
' query against SQL Server. Each public method follows the same sequence on a freshly created
' exporter of the requested format: fill its ReportHeaders, copy name, product details, evaluation
' flag and output path from objExportSettingsInfo, call StartReportProcessing, append the data,
' then call EndReportProcessing with an empty string. The settings object is shared state that the
' caller must assign before any method runs. Errors are caught inside each method and written to
' the log instead of being raised to the caller.
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Public Class InteractiveExportProcess


    ''' <summary>
    ''' There is one exporter field per output format. Each export method replaces only the field
    ''' for the chosen format with a new instance, so a field holds the exporter from the most
    ''' recent call of that format and the other two are left untouched.
    ''' </summary>
    Dim objCSVExportTemp As New CustomCSVExport

    Dim objHTMLExportTemp As New CustomHTMLExport

    Dim objExcelExportTemp As New CustomExcelExport
    ''' <summary>
    ''' Supplies every setting the export methods read: format, report name, generated date, header
    ''' values, product name and version, output folder, evaluation flag, Excel version and the
    ''' grid. If it is Nothing, the first access raises an exception that the method's Catch logs,
    ''' and no file is produced.
    ''' </summary>
    Public Property objExportSettingsInfo As ExportSettingsInfo
    ''' <summary>
    ''' Source label passed to WriteToLog from every Catch block in this class.
    ''' </summary>
    Const mSource As String = "Pelvera.ReportServices - InteractiveExportProcess"

    ''' <summary>
    ''' Procedure to write gridview or datatable contents to export file. 
    ''' </summary>

    Public Sub ExportFromGridView()
        ' Runs in three passes, each branching on ExportFormat: build and start the exporter,
        ' append the grid rows, then end the report. The passes must stay in this order because
        ' the append and end calls use the field set up in the first pass. A format other than
        ' HTML, CSV, XLS or XLSX matches no branch in any pass, so nothing is created or written
        ' and no error is raised.
        Try
            ' ReportFormat takes the requested format at the very start of the call, before any
            ' exporter is created, so it is set even if a later step fails.
            ReportFormat = objExportSettingsInfo.ExportFormat
            Dim strReportHeading As String = String.Empty
            Dim strReportheadervalue As String = String.Empty
            Dim reportheaderindex As Integer = 0
            Dim reportheadercount As Integer = 0
            'If there is any custom header then it should be added to Export file

            If objExportSettingsInfo.ExportFormat = "HTML" Then
                ' A new exporter is created on every call, so headers from a previous export never
                ' carry over into this one.
                objHTMLExportTemp = New CustomHTMLExport
                With objHTMLExportTemp
                    ' Headers are added in a fixed order: the report name, then the generated date
                    ' only when one is set, then the caller's custom headers.
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)

                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            ' The key comes from the same collection's Keys, so the lookup finds
                            ' it and overwrites strReportheadervalue with that key's value on each
                            ' pass.
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, strReportheadervalue)
                            ' A custom header whose key is already present is skipped rather than
                            ' replacing the existing entry, so the built-in entries win. For
                            ' example, a custom "Generated on" entry is dropped when
                            ' ReportGenerateDate is set, but kept when that date is empty.
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, strReportheadervalue)
                            End If
                        Next
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    ' The output path is the application folder plus the report name with the
                    ' format as its extension. With ReportName "Users" and format "HTML", the file
                    ' is Users.HTML in that folder.
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    ' IsEval is copied unchanged; this class does not act on it itself.
                    .IsEval = objExportSettingsInfo.IsEval
                    ' All headers and properties are assigned first, and StartReportProcessing
                    ' comes last, before any data is appended in the second pass.
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                objCSVExportTemp = New CustomCSVExport
                With objCSVExportTemp

                    ' The CSV exporter uses the key "Report Name:" with a colon. A custom header
                    ' keyed "Report Name" therefore does not count as a duplicate here and is
                    ' added as a separate entry, unlike in the HTML and Excel branches.
                    .ReportHeaders.Add("Report Name:", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, strReportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, strReportheadervalue)

                            End If
                        Next
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                ' XLS and XLSX share one branch and one exporter type; the two are distinguished
                ' only through the XLSVersion setting.
                objExcelExportTemp = New CustomExcelExport
                With objExcelExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, strReportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, strReportheadervalue)
                            End If
                        Next
                    End If
                    .Reportname = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .productVersion = objExportSettingsInfo.ApplicationVersion
                    ' Unlike the HTML and CSV branches, the extension is fixed to .XLSX whatever
                    ' the requested format. A request for "XLS" with ReportName "Users" still
                    ' names the file Users.XLSX.
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, objExportSettingsInfo.ReportName & ".XLSX")
                    .IsEval = objExportSettingsInfo.IsEval
                    ' The Excel version is copied only in this branch; the HTML and CSV exporters
                    ' receive no such setting here.
                    .XLSVersion = objExportSettingsInfo.XLSVersion
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "SQL" Then
            End If

            ' Second pass: the grid from the settings is handed to the exporter that the first
            ' pass created and started.
            If objExportSettingsInfo.ExportFormat = "HTML" Then
                With objHTMLExportTemp
                    .AppendDataFromGridView(objExportSettingsInfo.Grd)
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                With objCSVExportTemp

                    .AppendDataFromGridView(objExportSettingsInfo.Grd)
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                objExcelExportTemp.AppendDataFromGridView(objExportSettingsInfo.Grd)
            End If

            ' Third pass: ending the report is reached only if both earlier passes completed
            ' without an exception. Otherwise control jumps to the Catch, and EndReportProcessing
            ' is not called.
            If objExportSettingsInfo.ExportFormat = "HTML" Then
                objHTMLExportTemp.EndReportProcessing("")
            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                objCSVExportTemp.EndReportProcessing("")
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                objExcelExportTemp.EndReportProcessing("")
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller gets no signal that the export
            ' failed.
            WriteToLog(Err.Number, Err.Description, mSource, "ExportFromGridView")
        End Try
    End Sub

    ''' <summary>
    ''' Exports the result of a query against an Access database file. The highlight arguments are
    ''' not read here; they are passed unchanged to the exporter's AppendDatareaderforMDB together
    ''' with the column names. Header and exporter setup match ExportFromGridView.
    ''' </summary>
    Public Sub ExportInteractiveMDB(ByVal MDBfilename As String, ByVal strQuery As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccountstoHighlight As List(Of String) = Nothing)

        ' The outer Try logs any failure, including one raised inside the inner Try after its
        ' Finally has closed the reader and connection.
        Try
            ReportFormat = objExportSettingsInfo.ExportFormat
            Dim strReportHeading As String = String.Empty
            Dim strReportheadervalue As String = String.Empty

            If objExportSettingsInfo.ExportFormat = "HTML" Then
                'Export Settings for Custom HTML export
                objHTMLExportTemp = New CustomHTMLExport
                With objHTMLExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, strReportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, strReportheadervalue)
                            End If
                        Next
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                'Export Settings for Custom CSV export
                objCSVExportTemp = New CustomCSVExport
                With objCSVExportTemp
                    .ReportHeaders.Add("Report Name:", objExportSettingsInfo.ReportName)

                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, strReportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, strReportheadervalue)

                            End If
                        Next
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                'Export Settings for Custom XL export
                objExcelExportTemp = New CustomExcelExport
                With objExcelExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, strReportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, strReportheadervalue)
                            End If
                        Next
                    End If
                    .Reportname = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .productVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, objExportSettingsInfo.ReportName & ".XLSX")
                    .IsEval = objExportSettingsInfo.IsEval
                    .XLSVersion = objExportSettingsInfo.XLSVersion
                    .StartReportProcessing()
                End With
            End If
            ' Exporter setup is complete before the database is opened. A bad file name or query
            ' therefore fails after StartReportProcessing has run, and EndReportProcessing is then
            ' skipped.
            Dim objMDBconnection As New OleDb.OleDbConnection

            Dim mdbcmd As New OleDb.OleDbCommand

            Dim mdbReader As OleDb.OleDbDataReader = Nothing

            'Used to get the Columnnames from Reader
            Dim dicReadername As New List(Of String)
            Dim strFileName As String = String.Empty

            Dim strproviderstring As String = String.Empty
            ' The Jet OLE DB connection string is built directly from the file name. The same
            ' string is later given to the data adapter, which opens a connection of its own.
            strFileName = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & MDBfilename & ";"

            objMDBconnection.ConnectionString = strFileName
            Try
            ' Opened inside the inner Try so the Finally can close it whatever happens next.
            objMDBconnection.Open()
            mdbcmd.Connection = objMDBconnection

            mdbcmd.CommandText = strQuery
            mdbcmd.CommandType = CommandType.Text


            ' The query runs here for the reader that delivers the rows. It runs again through the
            ' adapter below to learn the column names, so it executes twice against the file.
            mdbReader = mdbcmd.ExecuteReader()

            ' tabledata exists only to supply column names and is dropped after the export.
            Dim tabledata As New DataTable

            ' Fill loads the full result into tabledata only so its column names can be read; the
            ' rows the exporter writes come from mdbReader.
            Dim adapter As New OleDb.OleDbDataAdapter(strQuery, strFileName)
            adapter.Fill(tabledata)
            'Get column names
            For Each objcolumn As DataColumn In tabledata.Columns
                ' Column names are collected in result order and passed to the exporter alongside
                ' the reader.
                dicReadername.Add(objcolumn.ColumnName.ToString())
            Next

            ' The exporter gets the data only when the reader has rows, and is ended either way,
            ' so an empty result gives a report without data.
            If Not mdbReader Is Nothing Then
                If mdbReader.HasRows Then
                    ' Read moves the reader onto the first row before it is handed over, so the
                    ' exporter receives it already positioned there.
                    mdbReader.Read()

                    If objExportSettingsInfo.ExportFormat = "HTML" Then
                        ' The final argument is Nothing in each exporter call in this class, while
                        ' the highlight options are forwarded exactly as received.
                        objHTMLExportTemp.AppendDatareaderforMDB(mdbReader, dicReadername, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccountstoHighlight, Nothing)
                    ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                        objCSVExportTemp.AppendDatareaderforMDB(mdbReader, dicReadername, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccountstoHighlight, Nothing)
                    ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                        objExcelExportTemp.AppendDatareaderforMDB(mdbReader, dicReadername, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccountstoHighlight, Nothing)
                    End If
                End If
                If objExportSettingsInfo.ExportFormat = "HTML" Then
                    objHTMLExportTemp.EndReportProcessing("")
                ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                    objCSVExportTemp.EndReportProcessing("")
                ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                    objExcelExportTemp.EndReportProcessing("")
                End If

            End If
            ' The adapter and table are released on the normal path only; the reader and
            ' connection are closed in the Finally below on every path.
            adapter.Dispose()
            tabledata = Nothing
            Finally
                ' The reader is closed before the connection. It is still Nothing only if
                ' ExecuteReader was never reached.
                If mdbReader IsNot Nothing Then mdbReader.Close()
                objMDBconnection.Close()
            End Try
        Catch ex As Exception
            ' As in the other methods, the failure is logged and not rethrown.
            WriteToLog(Err.Number, Err.Description, mSource, "ExportFromGridView")
        End Try
    End Sub

    ''' <summary>
    ''' Exports the result of a SQL Server query. The caller supplies server and database, plus an
    ''' account name and password that are used only when AuthenticationMode selects SQL
    ''' authentication. The highlight arguments are forwarded to AppendDatareaderforSQL unchanged.
    ''' Unlike the Access path, rows are appended and the report is ended without a check on whether
    ''' the result has rows.
    ''' </summary>
    Public Sub ExportInteractiveSQL(ByVal SQLQuery As String, ByVal DatabaseName As String, ByVal SqlServername As String, ByVal AuthenticationMode As AuthenticationMode, ByVal UserName As String, ByVal Password As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItmestoHighlight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccountstoHighlight As List(Of String) = Nothing)
        Try

            ReportFormat = objExportSettingsInfo.ExportFormat
            Dim reportHeading As String = String.Empty
            Dim reportheadervalue As String = String.Empty
            If objExportSettingsInfo.ExportFormat = "HTML" Then
                objHTMLExportTemp = New CustomHTMLExport
                With objHTMLExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If

                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, reportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, reportheadervalue)
                            End If
                        Next
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With

            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                'Export Settings for Custom CSVexport
                objCSVExportTemp = New CustomCSVExport
                With objCSVExportTemp
                    .ReportHeaders.Add("Report Name:", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If

                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, reportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, reportheadervalue)
                            End If
                        Next
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With


            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                'Export Settings for Custom XlsX export
                objExcelExportTemp = New CustomExcelExport
                With objExcelExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    'Bind Header values to export file
                    If Not objExportSettingsInfo.ReportHeadervalues.Count = 0 Then
                        For Each strHeader As String In objExportSettingsInfo.ReportHeadervalues.Keys
                            objExportSettingsInfo.ReportHeadervalues.TryGetValue(strHeader, reportheadervalue)
                            If Not .ReportHeaders.ContainsKey(strHeader) Then
                                .ReportHeaders.Add(strHeader, reportheadervalue)

                            End If
                        Next
                    End If
                    .Reportname = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .productVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, objExportSettingsInfo.ReportName & ".XLSX")
                    .IsEval = objExportSettingsInfo.IsEval
                    .XLSVersion = objExportSettingsInfo.XLSVersion
                    .StartReportProcessing()
                End With
            End If

            ' sqlReader starts as Nothing and is assigned only inside the block guarded by the
            ' Nothing test below.
            Dim sqlReader As SqlClient.SqlDataReader = Nothing


            Dim strFileName As String = String.Empty
            ' objCmd is replaced before use below; the instance made here is never executed.
            Dim objCmd As New SqlClient.SqlCommand
            Dim sqlconnection As SqlClient.SqlConnection = New SqlClient.SqlConnection
            Dim tabledata As DataTable = Nothing

            'Used to get the Columnnames from Reader
            Dim dicReadername As New List(Of String)


            ' The server name, credentials and authentication mode are the ones passed to this
            ' method.
            If AuthenticationMode = Pelvera.ReportServices.AuthenticationMode.SQLAuthentication Then '// If SQL Authentication
                ' With SQL authentication, the user name and password are placed directly in the
                ' connection string.
                strFileName = "Data Source=" & SqlServername & ";Initial Catalog=" & DatabaseName & ";User ID=" & UserName & ";Password=" & Password
            Else  '// If Windows Authentication
                ' Any other AuthenticationMode value takes this branch and connects with the
                ' current Windows identity through SSPI.
                strFileName = "Data Source=" & SqlServername & ";Initial Catalog=" & DatabaseName & ";Integrated Security=SSPI"
            End If

            ' Replaces the connection created at declaration with one that carries the connection
            ' string; only this instance is disposed in the Finally.
            sqlconnection = New SqlClient.SqlConnection(strFileName)

            Try
            ' The adapter below reuses this open connection. Because the connection is already
            ' open, Fill leaves it open for the reader that follows.
            sqlconnection.Open()
            Dim adapter As New SqlClient.SqlDataAdapter(SQLQuery, sqlconnection)

            tabledata = New DataTable

            ' As in the Access path, the full result is loaded only so that its column names can
            ' be read, and the query is run a second time below for the reader.
            adapter.Fill(tabledata)
            'Get column names
            For Each objcolumn As DataColumn In tabledata.Columns
                dicReadername.Add(objcolumn.ColumnName.ToString())
            Next

            ' sqlReader has not been assigned since its declaration, so this block runs on every
            ' call that gets this far.
            If sqlReader Is Nothing Then

                ' A new command on the same connection executes the query. The reader is not
                ' advanced before being passed to the exporter, unlike the Access path, where Read
                ' is called first.
                objCmd = New SqlClient.SqlCommand With {.Connection = sqlconnection, .CommandText = SQLQuery}

                sqlReader = objCmd.ExecuteReader()

                If objExportSettingsInfo.ExportFormat = "HTML" Then
                    objHTMLExportTemp.AppendDatareaderforSQL(sqlReader, dicReadername, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItmestoHighlight, PermissionstoHighlight, AccountstoHighlight, Nothing)
                    ' Each branch ends its own exporter right after appending. If the format
                    ' matches no branch, the reader is opened and then closed without any output.
                    objHTMLExportTemp.EndReportProcessing("")
                ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                    objCSVExportTemp.AppendDatareaderforSQL(sqlReader, dicReadername, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItmestoHighlight, PermissionstoHighlight, AccountstoHighlight, Nothing)
                    objCSVExportTemp.EndReportProcessing("")

                ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then

                    objExcelExportTemp.AppendDatareaderforSQL(sqlReader, dicReadername, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItmestoHighlight, PermissionstoHighlight, AccountstoHighlight, Nothing)
                    objExcelExportTemp.EndReportProcessing("")
                End If
            End If
            ' The adapter and table are disposed only when no exception was thrown; the Finally
            ' below covers the reader and connection.
            adapter.Dispose()
            tabledata.Dispose()

            Finally
                If sqlReader IsNot Nothing Then sqlReader.Close()
                ' Disposing the connection also closes it.
                sqlconnection.Dispose()
            End Try

        Catch ex As Exception
            ' Logged and swallowed, as in the other methods.
            WriteToLog(Err.Number, Err.Description, mSource, "ExportFromGridView")
        End Try
    End Sub
    ''' <summary>
    ''' Procedure to write gridview contents to export file
    ''' </summary>
    Public Sub ProcessGridViewContents()
        ' Same three-pass flow as ExportFromGridView, but with a different header set: no custom
        ' header values are read from the settings, and a domain or server header is added
        ' instead. ReportFormat is not assigned by this method.
        Try

            'Insert report name and generated date in header.


            If objExportSettingsInfo.ExportFormat = "HTML" Then
                objHTMLExportTemp = New CustomHTMLExport
                With objHTMLExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)

                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If

                    ' A location header is added when either the domain or the server name is
                    ' non-empty, and at most one is added. The domain takes priority: with an
                    ' empty DomainName and a server name set, the header is "Server ", while a
                    ' non-empty DomainName is used even if ServerName is also set.
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.DomainName) Or Not String.IsNullOrEmpty(objExportSettingsInfo.ServerName) Then
                        ' In Visual Basic, Nothing compares equal to "", so a DomainName of
                        ' Nothing also falls through to the server header.
                        If (objExportSettingsInfo.DomainName <> "") Then
                            ' The keys "Domain " and "Server " end in a space, and any lookup of
                            ' these headers must use the same spelling.
                            .ReportHeaders.Add("Domain ", objExportSettingsInfo.DomainName)
                        Else
                            .ReportHeaders.Add("Server ", objExportSettingsInfo.ServerName)
                        End If

                    End If

                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    ' Same path rule as the other methods: the folder, plus the report name, plus
                    ' the format as the extension.
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With

            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then

                objCSVExportTemp = New CustomCSVExport

                With objCSVExportTemp

                    ' The CSV exporter again uses "Report Name:" as its first key, with the colon.
                    .ReportHeaders.Add("Report Name:", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.DomainName) Or Not String.IsNullOrEmpty(objExportSettingsInfo.ServerName) Then
                        If (objExportSettingsInfo.DomainName <> "") Then
                            .ReportHeaders.Add("Domain ", objExportSettingsInfo.DomainName)
                        Else
                            .ReportHeaders.Add("Server ", objExportSettingsInfo.ServerName)
                        End If
                    End If
                    .ReportName = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .ProductVersion = objExportSettingsInfo.ApplicationVersion
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, (objExportSettingsInfo.ReportName & "." & objExportSettingsInfo.ExportFormat))
                    .IsEval = objExportSettingsInfo.IsEval
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                ' The Excel branch also sets XLSVersion and names the file with .XLSX for both XLS
                ' and XLSX requests.
                objExcelExportTemp = New CustomExcelExport
                With objExcelExportTemp
                    .ReportHeaders.Add("Report Name", objExportSettingsInfo.ReportName)
                    If Not String.IsNullOrEmpty(objExportSettingsInfo.ReportGenerateDate) Then
                        .ReportHeaders.Add("Generated on", objExportSettingsInfo.ReportGenerateDate)
                    End If

                    If Not String.IsNullOrEmpty(objExportSettingsInfo.DomainName) Or Not String.IsNullOrEmpty(objExportSettingsInfo.ServerName) Then
                        If (objExportSettingsInfo.DomainName <> "") Then

                            .ReportHeaders.Add("Domain ", objExportSettingsInfo.DomainName)
                        Else
                            .ReportHeaders.Add("Server ", objExportSettingsInfo.ServerName)
                        End If

                    End If
                    .Reportname = objExportSettingsInfo.ReportName
                    .Productname = objExportSettingsInfo.ApplicationName
                    .productVersion = objExportSettingsInfo.ApplicationVersion
                    ' With ReportName "Users", both "XLS" and "XLSX" requests write Users.XLSX in
                    ' the application folder.
                    .InputFileName = Path.Combine(objExportSettingsInfo.ApplicationDirectoryPath, objExportSettingsInfo.ReportName & ".XLSX")
                    .IsEval = objExportSettingsInfo.IsEval
                    .XLSVersion = objExportSettingsInfo.XLSVersion
                    .StartReportProcessing()
                End With
            ElseIf objExportSettingsInfo.ExportFormat = "SQL" Then
            End If

            ' The grid is appended only after the chosen exporter has been started in the first
            ' pass.
            If objExportSettingsInfo.ExportFormat = "HTML" Then
                objHTMLExportTemp.AppendDataFromGridView(objExportSettingsInfo.Grd)
            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                objCSVExportTemp.AppendDataFromGridView(objExportSettingsInfo.Grd)
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                objExcelExportTemp.AppendDataFromGridView(objExportSettingsInfo.Grd)
            End If

            ' The report is ended last. A failure in the append step skips this call and goes
            ' straight to logging.
            If objExportSettingsInfo.ExportFormat = "HTML" Then
                objHTMLExportTemp.EndReportProcessing("")
            ElseIf objExportSettingsInfo.ExportFormat = "CSV" Then
                objCSVExportTemp.EndReportProcessing("")
            ElseIf objExportSettingsInfo.ExportFormat = "XLS" Or objExportSettingsInfo.ExportFormat = "XLSX" Then
                objExcelExportTemp.EndReportProcessing("")
            End If

        Catch ex As Exception
            ' Logged under this method's name and not rethrown.
            WriteToLog(Err.Number, Err.Description, mSource, "ProcessGridViewContents")
        End Try
    End Sub
End Class
