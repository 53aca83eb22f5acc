' Reads the reporter's XML settings files and turns them into DataTables or TaskInfo values. Each
' loader first shapes a DataTable with SetReportHeader. If the file exists, a DataSet reads the
' XML and the loader switches to the DataSet's table of the expected name; the header-only table
' is what remains when the file is missing. IsDomainSettingsAvailable and
' IsSQLServerSettingsAvailable reduce those reads to yes/no checks. All routines but
' IsSQLServerSettingsAvailable catch their own exceptions and log them through
' Utilities.WriteToLog under this module's name instead of raising them.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Pelvera.ADChangeTracker.Common

Friend Module mFunctions

    ''' <summary>
    ''' Passed as the first argument of every log call here so entries identify this module.
    ''' </summary>
    Private Const mModuleName As String = "mFunctions"
    ''' <summary>
    ''' Returns True only when the settings read succeeds, names a server, and the authentication
    ''' mode is usable: Windows mode needs nothing more, and mixed mode needs a non-empty password,
    ''' with the user name unchecked. A failed read or an empty server name ends the function
    ''' without a Return, which yields the Boolean default False.
    ''' </summary>
    Public Function IsSQLServerSettingsAvailable() As Boolean
        Dim _SQLServerName As String
        Dim _SQLAuthMode As Utilities.SQLServerAuthenticationModeEnum
        Dim _SQLUserName As String
        Dim _SQLPassword As String
        ' The strings are passed ByRef to the reader, so they start as empty strings; if the
        ' reader leaves them untouched, the IsNullOrEmpty checks see empty values.
        _SQLServerName = "" : _SQLUserName = "" : _SQLPassword = ""
        If Utilities.GetSQLServerSettingsFromXML(_SQLServerName, _SQLAuthMode, _SQLUserName, _SQLPassword) Then
            If Not String.IsNullOrEmpty(_SQLServerName) Then
                ' For example, mixed mode with a server name set but an empty password fails this
                ' test, is not Windows mode either, and falls through to Return False.
                If _SQLAuthMode = Utilities.SQLServerAuthenticationModeEnum.MixedMode AndAlso String.IsNullOrEmpty(_SQLPassword) = False Then Return True
                If _SQLAuthMode = Utilities.SQLServerAuthenticationModeEnum.WindowsNT Then Return True
                Return False
            End If
        End If
    End Function

    Public Function IsDomainSettingsAvailable() As Boolean
        Try
            Dim _DomainTable As DataTable
            ' GetDomainServerSettingsFromXML can return a header-only table with no rows when the
            ' file is missing, or Nothing when the file has no rows. Both cases fail the test
            ' below and give False.
            _DomainTable = GetDomainServerSettingsFromXML()
            If Not _DomainTable Is Nothing AndAlso _DomainTable.Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            Utilities.WriteToLog(mModuleName, "IsDomainSettingsAvailable", ex.Message, 0, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Callers get one of three results. It returns the loaded tblDomainList table when that table
    ''' has at least one row, and the empty table shaped by SetReportHeader when DomainSettings.XML
    ''' does not exist. It returns Nothing when the file lacks that table, the table has no rows, or
    ''' reading throws.
    ''' </summary>
    Public Function GetDomainServerSettingsFromXML() As DataTable
        Dim _SettingsDataTable As New DataTable("tblDomainList"), _SettingsDataSet As New DataSet
        Dim _SettingsRow As DataRow = Nothing
        Try
            Dim _SettingsFilePath As String
            _SettingsFilePath = Pelvera.ADChangeTracker.Common.Product.ApplicationSettingsPath("DomainSettings.XML")

            SetReportHeader("Domain Settings", _SettingsDataTable)
            If File.Exists(_SettingsFilePath) Then
                _SettingsDataSet.ReadXml(_SettingsFilePath)
                _SettingsDataTable = _SettingsDataSet.Tables("tblDomainList")
                If Not _SettingsDataTable Is Nothing Then
                    If _SettingsDataTable.Rows.Count > 0 Then
                        Return _SettingsDataTable
                    Else
                        _SettingsDataTable = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog(mModuleName, "GetServerSettingsFromXML", ex.Message, 0, "")
            _SettingsDataTable = Nothing
        Finally
            ' Assigning the function name in Finally sets the result on every path, including the
            ' early Return and the Catch.
            GetDomainServerSettingsFromXML = _SettingsDataTable
            If Not _SettingsDataTable Is Nothing Then
                _SettingsDataTable.Dispose() : _SettingsDataSet.Dispose()
            End If
            _SettingsRow = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces all columns of the given table with the fixed column set for one settings kind. The
    ''' table is ByRef so that an unknown SettingsName sets the caller's variable to Nothing; a
    ''' table that is already Nothing is only logged. GetExportSettingsFromXML looks up row fields
    ''' by these same column strings.
    ''' </summary>
    Public Sub SetReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As System.Data.DataTable)
        Try
            If SettingsDataTable Is Nothing Then Utilities.WriteToLog(mModuleName, "SetReportHeader", "DataTable is Nothing", 0, "") : Return
            ' Clearing first lets the same table be reshaped without duplicate-column errors from
            ' Columns.Add.
            SettingsDataTable.Columns.Clear()
            Select Case SettingsName
                Case "Domain Settings"
                    SettingsDataTable.Columns.Add("Domain Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("Domain COntroller Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("User Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("Password", GetType(System.String))
                    SettingsDataTable.Columns.Add("Connection Status", GetType(System.String))
                    SettingsDataTable.Columns.Add("DC Input Option", GetType(System.Int32))
                    SettingsDataTable.Columns.Add("Connection Option", GetType(System.Int32))
                    SettingsDataTable.Columns.Add("Is Credential Stored", GetType(System.Boolean))
                    SettingsDataTable.Columns.Add("Created Date", GetType(System.DateTime))
                    SettingsDataTable.Columns.Add("Modified Date", GetType(System.DateTime))
                Case "SQL Server Settings"
                    SettingsDataTable.Columns.Add("SQL Server Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("Authentication Mode", GetType(System.String))
                    SettingsDataTable.Columns.Add("User Name", GetType(System.String))
                Case "SMTP Server Settings"
                    SettingsDataTable.Columns.Add("SMTP Server Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("From Address", GetType(System.String))
                Case "Task Export Settings"
                    SettingsDataTable.Columns.Add("Task Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("Export", GetType(System.Boolean))
                    SettingsDataTable.Columns.Add("Export Format", GetType(System.String))
                    SettingsDataTable.Columns.Add("Export Path", GetType(System.String))
                    SettingsDataTable.Columns.Add("Create Time Stamp Folder", GetType(System.Boolean))
                    SettingsDataTable.Columns.Add("Print", GetType(System.Boolean))
                    SettingsDataTable.Columns.Add("Printer", GetType(System.String))
                    SettingsDataTable.Columns.Add("IsLandscape Mode", GetType(System.Boolean))
                    SettingsDataTable.Columns.Add("Page Right Margin", GetType(System.String))
                    SettingsDataTable.Columns.Add("Page Left Margin", GetType(System.String))
                    SettingsDataTable.Columns.Add("Page Top Margin", GetType(System.String))
                    SettingsDataTable.Columns.Add("Page Bottom Margin", GetType(System.String))
                    SettingsDataTable.Columns.Add("Page Raw Kind", GetType(System.String))
                    SettingsDataTable.Columns.Add("Page Height", GetType(System.String))
                    SettingsDataTable.Columns.Add("Page Width", GetType(System.String))
                    SettingsDataTable.Columns.Add("Paper Source Name", GetType(System.String))
                    SettingsDataTable.Columns.Add("E-mail", GetType(System.Boolean))
                    SettingsDataTable.Columns.Add("E-mail Format", GetType(System.String))
                    SettingsDataTable.Columns.Add("To Address", GetType(System.String))
                    SettingsDataTable.Columns.Add("From Address", GetType(System.String))
                    SettingsDataTable.Columns.Add("Mail Subject", GetType(System.String))
                    SettingsDataTable.Columns.Add("Mail Body Text", GetType(System.String))
                    SettingsDataTable.Columns.Add("SMTP Server", GetType(System.String))
                    SettingsDataTable.Columns.Add("Is Zip Format", GetType(System.Boolean))
                Case Else
                    SettingsDataTable = Nothing
            End Select
        Catch ex As Exception
            Utilities.WriteToLog(mModuleName, "SetReportHeader", ex.Message, 0, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies task export settings from the tblTaskExportSettings table of ServerSettings.XML onto
    ''' ObjTaskInfo through its properties. When the file is missing, or the table is absent or
    ''' empty, ObjTaskInfo is left unchanged.
    ''' </summary>
    Public Sub GetExportSettingsFromXML(ByRef ObjTaskInfo As Pelvera.ADChangeTracker.Reporter.TaskInfo)
        Dim _SettingsDataTable As New DataTable("tblTaskExportSettings"), _SettingsDataSet As New DataSet
        Dim _SettingsRow As DataRow = Nothing
        Try
            Dim _SettingsFilePath As String
            _SettingsFilePath = Pelvera.ADChangeTracker.Common.Product.ApplicationSettingsPath("ServerSettings.XML")
            SetReportHeader("Task Export Settings", _SettingsDataTable)
            If File.Exists(_SettingsFilePath) Then
                _SettingsDataSet.ReadXml(_SettingsFilePath)
                _SettingsDataTable = _SettingsDataSet.Tables("tblTaskExportSettings")
                If Not _SettingsDataTable Is Nothing AndAlso _SettingsDataTable.Rows.Count > 0 Then
                    With ObjTaskInfo
                        ' Every row writes the same properties, so with several rows the last one
                        ' wins. For example, if row 1 has Export True and row 2 has False,
                        ' ExportReport ends False.
                        For Each _SettingsRow In _SettingsDataTable.Rows
                            ' Item values are converted implicitly to each property's type. A
                            ' DBNull value or a missing column raises an exception, which the
                            ' Catch logs, and properties set before that point keep their new
                            ' values.
                            .ExportReport = _SettingsRow.Item("Export")
                            .ExportFormat = _SettingsRow.Item("Export Format")
                            .ExportPath = _SettingsRow.Item("Export Path")
                            .ExportToTimeStampFolder = _SettingsRow.Item("Create Time Stamp Folder")
                            .PrintReport = _SettingsRow.Item("Print")
                            .PrinterName = _SettingsRow.Item("Printer")
                            ' Page setup is applied only when Page Height has text; otherwise
                            ' PagesSetupInfo keeps whatever it held, such as Nothing margins on a
                            ' new TaskInfo.
                            If String.IsNullOrEmpty(Convert.ToString(_SettingsRow.Item("Page Height"))) = False Then
                                .PagesSetupInfo._IsLandscape = _SettingsRow.Item("IsLandscape Mode")
                                With .PagesSetupInfo
                                    ' Margins takes left, right, top and bottom in that order, so
                                    ' the arguments follow it rather than the header's
                                    ' right-before-left column order. The stored strings are
                                    ' converted to integers for it.
                                    ._Margins = New System.Drawing.Printing.Margins(_SettingsRow.Item("Page Left Margin"), _
                                    _SettingsRow.Item("Page Right Margin"), _SettingsRow.Item("Page Top Margin"), _SettingsRow.Item("Page Bottom Margin"))
                                    ._PaperSize = New System.Drawing.Printing.PaperSize
                                    ._PaperSize.RawKind = _SettingsRow.Item("Page Raw Kind")
                                    ._PaperSize.Width = _SettingsRow.Item("Page Width")
                                    ._PaperSize.Height = _SettingsRow.Item("Page Height")
                                    ._PaperSourceName = _SettingsRow.Item("Paper Source Name")
                                End With
                            End If
                            .EmailReport = _SettingsRow.Item("E-mail")
                            .EMailAttachFormat = _SettingsRow.Item("E-mail Format")
                            .EMailToAddress = _SettingsRow.Item("To Address")
                            .EMailFromAddress = _SettingsRow.Item("From Address")
                            .EMailSubjectText = _SettingsRow.Item("Mail Subject")
                            .EMailBodyText = _SettingsRow.Item("Mail Body Text")
                            .SMTPServerName = _SettingsRow.Item("SMTP Server")
                            .EMailCanCompress = _SettingsRow.Item("Is Zip Format")
                        Next
                    End With
                    ' Clearing the reference here makes the Finally block skip its Dispose calls
                    ' on this successful path.
                    _SettingsDataTable = Nothing
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog(mModuleName, "GetExportSettingsFromXML", ex.Message, 0, "")
            _SettingsDataTable = Nothing
        Finally
            ' Reached with the header-only table when the file is missing, so that table and the
            ' unused DataSet are disposed.
            If Not _SettingsDataTable Is Nothing Then
                _SettingsDataTable.Dispose() : _SettingsDataSet.Dispose()
            End If
            _SettingsRow = Nothing
        End Try
    End Sub

End Module
