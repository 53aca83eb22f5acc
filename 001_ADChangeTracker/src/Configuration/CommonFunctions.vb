' Shared helpers for the configuration UI: they define settings DataTable schemas, read those
' tables from XML files under the application settings path, move domain settings between grid,
' table and XML, test directory connections, drive a late-bound COM job scheduler, and fill grids
' and tree views from SQL Server. SetReportHeader is the schema source for the XML readers and for
' FillDomainGridDetailsToTable, so its column names must match the names indexed elsewhere. The
' domain grid's fixed column layout is written by TransferDomainSettings and read back by
' FillDomainGridDetailsToTable. SharedDefinitions.StringLookup, keyed by upper-cased DC name, is
' filled by UpdateAuthenticatedDCs and consulted by IsConnectedDC.
Imports System.Text.RegularExpressions
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Common.Database
Imports Pelvera.ADChangeTracker.Common.ProfileManagerBase


Namespace Configuration
    Module CommonFunctions
        ' ***********************************************************************
        ' Module:         mFunctions.VB
        ' Description:    Supports common function used in the application.
        ' ***********************************************************************

        Private Const MODULE_NAME As String = "mFunctions"
        ''' <summary>
        ''' Text written into the Connection Status cell (column 5) of the domain grid by
        ''' TransferDomainSettings in modes 1 and 2, so any comparison against status text should
        ''' use these constants.
        ''' </summary>
        Public Const NOT_CONNECTED As String = "Not connected"
        Public Const CONNECTED As String = "Connected"

        ''' <summary>
        ''' Win32 declaration that FillDGridEx uses to suspend painting of the grid's parent window
        ''' while the grid is rebuilt; passing 0 releases the lock. The handle is narrowed to
        ''' Integer to match the ToInt32 call at the call site.
        ''' </summary>
        Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

        ''' <summary>
        ''' Rebuilds the columns of the given table for one named settings schema. Existing columns
        ''' are cleared first, so calling again re-shapes the table instead of adding duplicates.
        ''' The column names are the keys other routines use with row("...") and DataTable.Select,
        ''' including the spelling "Domain COntroller Name", so renaming one here means renaming it
        ''' at every reader. A name with no matching Case sets the ByRef argument to Nothing, and a
        ''' Nothing table is logged and left alone.
        ''' </summary>
        Public Sub SetReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As DataTable)
            ' 
            ' Purpose: Creates the columns of the settings table for the specified settings name.
            ' 
            Dim objprimarycol() As DataColumn
            Try
                ' With no table there is nothing to shape; the method logs and leaves without
                ' touching the reference.
                If SettingsDataTable Is Nothing Then
                    WriteToLog(MODULE_NAME, "SetReportHeader", "DataTable is Nothing", 0, "")
                    Exit Sub
                Else
                    SettingsDataTable.Columns.Clear()
                End If
                Select Case SettingsName
                    ' Thirteen columns. The domain grid from TransferDomainSettings has twelve,
                    ' and FillDomainGridDetailsToTable writes neither Password, Connection Status
                    ' nor Connection Option, so those stay DBNull in tables filled from the grid.
                    Case "Domain Settings"
                        SettingsDataTable.Columns.Add("Domain Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("Domain COntroller Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("Tracking Scope", GetType(System.String))
                        SettingsDataTable.Columns.Add("User Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("Password", GetType(System.String))
                        SettingsDataTable.Columns.Add("Connection Status", GetType(System.String))
                        SettingsDataTable.Columns.Add("DC Input Option", GetType(System.Int32))
                        SettingsDataTable.Columns.Add("Connection Option", GetType(System.Int32))
                        SettingsDataTable.Columns.Add("Is Credential Stored", GetType(System.Boolean))
                        SettingsDataTable.Columns.Add("Created Date", GetType(System.DateTime))
                        SettingsDataTable.Columns.Add("Modified Date", GetType(System.DateTime))
                        SettingsDataTable.Columns.Add("GPO Tracking", GetType(System.Boolean))
                        SettingsDataTable.Columns.Add("Event Log Collection", GetType(System.Boolean))
                    ' Same two-column shape as "Selected Objects" below: a display name paired
                    ' with its LDAP attribute name.
                    Case "Excluded Properties"
                        SettingsDataTable.Columns.Add("Display Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("LDAP Name", GetType(System.String))
                    Case "SQL Server Settings"
                        SettingsDataTable.Columns.Add("SQL Server Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("Authentication Mode", GetType(System.String))
                        SettingsDataTable.Columns.Add("User Name", GetType(System.String))
                    Case "SMTP Server Settings"
                        SettingsDataTable.Columns.Add("SMTP Server Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("From Address", GetType(System.String))

                    ' Export, print and mail options for one scheduled task; margins and page
                    ' sizes are kept as strings, not numbers. GetExportSettingsforTaskFromXML
                    ' selects rows of this table by Task Name.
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

                    ' Dates are stored as text and Change Type as Int32; GetSearchTemplateDetails
                    ' copies each of these ten columns into a ReportFilter by name.
                    Case "Search Templates"
                        SettingsDataTable.Columns.Add("From Date", GetType(System.String))
                        SettingsDataTable.Columns.Add("To Date", GetType(System.String))
                        SettingsDataTable.Columns.Add("Change Type", GetType(System.Int32))
                        SettingsDataTable.Columns.Add("Show Only", GetType(System.String))
                        SettingsDataTable.Columns.Add("Filter Field", GetType(System.String))
                        SettingsDataTable.Columns.Add("Filter Operator", GetType(System.String))
                        SettingsDataTable.Columns.Add("Filter Value", GetType(System.String))
                        SettingsDataTable.Columns.Add("Domain Names", GetType(System.String))
                        SettingsDataTable.Columns.Add("Report Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("Report Description", GetType(System.String))

                    ' Subset of the search template shape, read by GetSearchEventsTemplateDetails,
                    ' with all event IDs held in a single string column.
                    Case "Search Events Templates"
                        SettingsDataTable.Columns.Add("From Date", GetType(System.String))
                        SettingsDataTable.Columns.Add("To Date", GetType(System.String))
                        SettingsDataTable.Columns.Add("Event IDs", GetType(System.String))
                        SettingsDataTable.Columns.Add("Domain Names", GetType(System.String))
                        SettingsDataTable.Columns.Add("Report Name", GetType(System.String))

                    Case "Selected Objects"
                        SettingsDataTable.Columns.Add("Display Name", GetType(System.String))
                        SettingsDataTable.Columns.Add("LDAP Name", GetType(System.String))

                    ' Host Name is created on its own so it can be placed in the PrimaryKey array
                    ' before the other three string columns are added with AddRange.
                    Case "EventLogServiceSettings"
                        With SettingsDataTable.Columns
                            ReDim objprimarycol(1)
                            Dim objcol = New DataColumn("Host Name", GetType(System.String))
                            SettingsDataTable.Columns.Add(objcol)
                            objprimarycol(0) = objcol
                            SettingsDataTable.PrimaryKey = objprimarycol

                            .AddRange(New DataColumn() {New DataColumn("Domain Name", GetType(System.String)), New DataColumn("Status", GetType(System.String)), New DataColumn("Log Path Name", GetType(System.String))})
                        End With
                    ' Alert settings get Event ID as the primary key through the shared helper
                    ' below.
                    Case "EmailAlertsSettings"
                        FillEmailAlertsSettingsHeaders(SettingsName, SettingsDataTable, True)
                    ' The summary adds DC, domain and user columns first, then the shared alert
                    ' columns without a primary key, so the same Event ID can appear on several
                    ' rows, one per DC.
                    Case "EmailAlertsSummary"
                        With SettingsDataTable.Columns
                            .AddRange(New DataColumn() {New DataColumn("Domain Controller Name", GetType(System.String)), New DataColumn("Domain Name", GetType(System.String)), New DataColumn("User Name", GetType(System.String))})
                        End With

                        FillEmailAlertsSettingsHeaders(SettingsName, SettingsDataTable, False)
                    ' Because the parameter is ByRef, an unrecognised name replaces the caller's
                    ' reference with Nothing; a caller that goes on to use the table would then
                    ' raise NullReferenceException.
                    Case Else
                        SettingsDataTable = Nothing
                End Select

            Catch ex As Exception
                ' Errors are only logged; a failure part way leaves the table with the columns
                ' added so far.
                WriteToLog(MODULE_NAME, "SetReportHeader", ex.Message, 0, "")
            End Try
        End Sub
        ''' <summary>
        ''' Adds Event ID first, optionally as the primary key, then six string columns. The ByVal
        ''' parameter still changes the caller's table because only the reference is copied.
        ''' Example: SetReportHeader("EmailAlertsSummary") yields DC, domain and user, then Event ID
        ''' and the six alert columns, ten in total.
        ''' </summary>
        Private Sub FillEmailAlertsSettingsHeaders(ByVal SettingsName As String, ByVal SettingsDataTable As DataTable, ByVal bPrimarykey As Boolean)
            Dim objprimarycol() As DataColumn
            With SettingsDataTable.Columns
                Dim objcol = New DataColumn("Event ID", GetType(System.String))
                SettingsDataTable.Columns.Add(objcol)
                If bPrimarykey = True Then
                    ReDim objprimarycol(1)
                    objprimarycol(0) = objcol
                    SettingsDataTable.PrimaryKey = objprimarycol
                End If
                .AddRange(New DataColumn() {New DataColumn("E-mail Alert Configured", GetType(System.String)), New DataColumn("Recipients", GetType(System.String)), New DataColumn("Sender", GetType(System.String)), New DataColumn("SMTP Server Name", GetType(System.String)), New DataColumn("Send Alerts for every __ events", GetType(System.String)), New DataColumn("Description", GetType(System.String))})
            End With
        End Sub
        ''' <summary>
        ''' Reports whether SMTP settings can be read: the result is exactly what
        ''' GetSMTPServerSettingsFromXML returns, True when the server settings XML exists and holds
        ''' at least one SMTP row. The server name and from address it reads are discarded here, and
        ''' an exception is logged and gives False.
        ''' </summary>
        Public Function IsSMTPSettingsAvailable() As Boolean
            Try
                Dim strSmtpServerName As String
                Dim strSmtpFromAddress As String
                Dim strConfigFile As String
                strSmtpFromAddress = ""
                strSmtpServerName = ""
                strConfigFile = "ServerSettings.XML"
                strSmtpFromAddress = Product.ApplicationSettingsPath(strConfigFile)
                strConfigFile = " "
                If GetSMTPServerSettingsFromXML(strSmtpServerName, strConfigFile) = True Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "IsDomainSettingsAvailable", ex.Message, 0, "")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Loads the server settings XML into a DataSet and copies server name and from address
        ''' from the tblSMTPServerSettings table into the ByRef arguments. Rows are visited in order
        ''' and each overwrites the outputs, so with two rows the second row's values win. The
        ''' outputs are untouched when the file or table is missing or empty, and the result is True
        ''' only after at least one row was copied.
        ''' </summary>
        Public Function GetSMTPServerSettingsFromXML(ByRef SMTPServerName As String, ByRef FromAddress As String) As Boolean
            ' 
            ' Purpose: Reads the SMTP server name and the from address from the server settings XML file.
            ' Returns: This function returns a boolean value, whether it suceed or fail.
            Dim objrow As DataRow
            Dim blnflag As Boolean = False
            Dim objds As New DataSet
            Dim objdt As New DataTable("tblSMTPServerSettings")
            objrow = Nothing
            Try
                Dim strSettingsFilePath As String
                Dim strConfigFile As String
                strConfigFile = "ServerSettings.XML"
                strSettingsFilePath = Product.ApplicationSettingsPath(strConfigFile)
                ' objdt is shaped here but never added to objds, so ReadXml infers the schema from
                ' the file; the shaped table is then replaced by the table read from the file, or
                ' by Nothing when the file lacks that table.
                SetReportHeader("SMTP Server Settings", objdt)
                If System.IO.File.Exists(strSettingsFilePath) = True Then
                    objds.ReadXml(strSettingsFilePath)
                    objdt = objds.Tables("tblSMTPServerSettings")
                    If Not objdt Is Nothing Then
                        If objdt.Rows.Count > 0 Then
                            For Each objrow In objdt.Rows
                                ' A DBNull cell cannot convert to String and a missing column
                                ' raises ArgumentException; either exception lands in the Catch
                                ' and the result is False, possibly after earlier rows already set
                                ' the outputs.
                                SMTPServerName = objrow("SMTP Server Name")
                                FromAddress = objrow("From Address")
                                blnflag = True
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetSMTPServerSettingsFromXML", ex.Message, 0, "")
                blnflag = False
            Finally
                ' Assigning the result in the Finally makes both the normal and the failure path
                ' return blnflag.
                GetSMTPServerSettingsFromXML = blnflag
                If Not objdt Is Nothing Then
                    objdt.Dispose()
                    objds.Dispose()
                End If
                objrow = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Works on the domain grid in one of three modes: 0 builds the twelve-column layout, 1
        ''' copies every cell of SourceGrid into DestinationGrid and recomputes status, 2 appends
        ''' one row per domain from the domain settings XML. Column meaning is fixed by index: 0
        ''' domain, 1 DC, 2 tracking scope text with the OU list in Tag, 3 user, 4 password mask
        ''' with the password in Tag, 5 status, 6 to 11 hidden settings.
        ''' FillDomainGridDetailsToTable reads the same indexes, so both must change together.
        ''' </summary>
        Public Sub TransferDomainSettings(ByVal iMode As Integer _
                                          , ByRef SourceGrid As DataGridView _
                                          , Optional ByRef DestinationGrid As DataGridView = Nothing)
            ' 
            ' Purpose: Prepares the domain grid (mode 0), copies it to another grid (mode 1)
            '          or fills it from the domain settings XML (mode 2).
            ' 

            Dim objTable As DataTable
            Dim objrow As DataRow
            Dim objnetcredential As System.Net.NetworkCredential
            Try

                If iMode = 0 Then
                    ' Since SourceGrid is ByRef, a grid created here is handed back to the caller.
                    If SourceGrid Is Nothing Then
                        SourceGrid = New DataGridView
                        With SourceGrid
                            .AllowUserToAddRows = False
                            .AllowUserToDeleteRows = True
                        End With
                    End If
                    With SourceGrid
                        .Rows.Clear()
                        ' Dropping to zero first removes earlier columns, so headers and
                        ' visibility are rebuilt from nothing rather than merged with an old
                        ' layout.
                        .ColumnCount = 0
                        .ColumnCount = 12
                        .Columns(0).HeaderText = "Domain Name"
                        .Columns(1).HeaderText = "Domain Controller Name"
                        .Columns(2).HeaderText = "Tracking Scope"
                        .Columns(3).HeaderText = "User Name"
                        .Columns(4).HeaderText = "Password"
                        .Columns(5).HeaderText = "Connection Status"
                        .Columns(6).HeaderText = "DC Input Option"
                        .Columns(7).HeaderText = "Is Credential Stored"
                        .Columns(8).HeaderText = "Create Date"
                        .Columns(9).HeaderText = "Modified Date"
                        .Columns(10).HeaderText = "GPO Tracking"
                        .Columns(11).HeaderText = "Event Log Collection"
                        ' Hidden columns still carry values through mode 1 copies and back into
                        ' FillDomainGridDetailsToTable, but LoadDataFromGridToDataTable keeps only
                        ' visible columns, so these five never reach a table built that way.
                        .Columns(6).Visible = False ' DC Input Option
                        .Columns(7).Visible = False ' Is Credential Stored
                        .Columns(8).Visible = False ' Create Date
                        .Columns(9).Visible = False ' Modify Date
                        .Columns(11).Visible = False ' Event Log Collection

                    End With
                ElseIf iMode = 1 Then
                    ' The counters are Int16, so a grid with more than 32767 rows raises
                    ' OverflowException, which the Catch logs, ending the copy.
                    Dim iColumnCount As Int16
                    Dim iRowCount As Int16
                    ' Mode 1 needs a DestinationGrid; the default Nothing raises
                    ' NullReferenceException here, which is only logged.
                    DestinationGrid.ColumnCount = SourceGrid.ColumnCount
                    If SourceGrid.RowCount > 0 Then
                        ' Rows are created in the destination before the loop so every
                        ' Rows(iRowCount) index exists when cells are written.
                        DestinationGrid.RowCount = SourceGrid.RowCount
                        For iRowCount = 0 To SourceGrid.RowCount - 1 ' For number of rows
                            If SourceGrid.ColumnCount > 0 Then
                                For iColumnCount = 0 To SourceGrid.ColumnCount - 1 'copy values of each cell
                                    DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Value = SourceGrid.Rows(iRowCount).Cells(iColumnCount).Value
                                    ' Only the password (4) and tracking scope (2) Tags are
                                    ' copied, because those Tags hold the real password and the OU
                                    ' list behind the displayed text; Tags of other columns are
                                    ' not carried over.
                                    If iColumnCount = 4 Then ' Fill the cell tag also for the password column

                                        DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Tag = SourceGrid.Rows(iRowCount).Cells(iColumnCount).Tag
                                    ElseIf iColumnCount = 2 Then
                                        DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Tag = SourceGrid.Rows(iRowCount).Cells(iColumnCount).Tag
                                    ElseIf iColumnCount = 5 Then
                                        ' Status is recomputed from the source row instead of
                                        ' copied: DC from column 1, user from column 3 and the
                                        ' password cell's Value, which is the mask for rows loaded
                                        ' in mode 2, so IsConnectedDC sees a non-empty password
                                        ' whenever a mask is shown.
                                        With SourceGrid.Rows(iRowCount)
                                            If IsConnectedDC(.Cells(1).Value, .Cells(3).Value, .Cells(4).Value) = True Then
                                                DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Value = CONNECTED
                                                DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Style.ForeColor = Color.Green
                                            Else
                                                DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Value = NOT_CONNECTED
                                                DestinationGrid.Rows(iRowCount).Cells(iColumnCount).Style.ForeColor = Color.Red
                                            End If
                                        End With

                                    End If
                                Next
                            End If
                        Next
                    End If
                ElseIf (iMode = 2) Then
                    ' Rows are appended after any existing ones; running mode 2 twice on the same
                    ' grid lists each domain twice.
                    objTable = Nothing
                    objTable = GetDomainServerSettingsFromXML()
                    If Not objTable Is Nothing Then
                        If objTable.Rows.Count > 0 Then
                            With SourceGrid
                                For Each objrow In objTable.Rows
                                    .RowCount = .RowCount + 1
                                    .Rows(.RowCount - 1).Cells(0).Value = objrow("Domain Name")
                                    .Rows(.RowCount - 1).Cells(1).Value = objrow("Domain COntroller Name")
                                    ' Placeholder text; both branches below overwrite it.
                                    .Rows(.RowCount - 1).Cells(2).Value = "Tracking Scope"
                                    ' A non-empty scope means specific OUs: a scope string such as
                                    ' "OU=Sales,DC=corp,DC=local" is kept in Tag while the cell
                                    ' shows "Specific OU(s)"; an empty scope shows "Entire Domain"
                                    ' with an empty Tag. A DBNull scope cannot convert to String,
                                    ' so that exception ends loading and is logged.
                                    If Not String.IsNullOrEmpty(objrow("Tracking Scope")) Then
                                        .Rows(.RowCount - 1).Cells(2).Tag = objrow("Tracking Scope")
                                        .Rows(.RowCount - 1).Cells(2).Value = "Specific OU(s)"
                                    Else
                                        .Rows(.RowCount - 1).Cells(2).Value = "Entire Domain"
                                        .Rows(.RowCount - 1).Cells(2).Tag = ""
                                    End If
                                    .Rows(.RowCount - 1).Cells(3).Value = objrow("User Name")
                                    ' A DBNull user name gives an empty string from ToString, so
                                    ' no profile lookup is made and the password cells stay empty.
                                    If Not String.IsNullOrEmpty(.Rows(.RowCount - 1).Cells(3).Value.ToString) Then
                                        ' When a stored profile exists the grid shows a fixed mask
                                        ' while the real password sits in the cell Tag, which mode
                                        ' 1 and FillDomainGridDetailsToTable read; a missing
                                        ' profile is logged and the password cells stay empty.
                                        If IsProfileExists(.Rows(.RowCount - 1).Cells(3).Value.ToString) = True Then
                                            objnetcredential = GetNetworkCredential(.Rows(.RowCount - 1).Cells(3).Value.ToString)
                                            .Rows(.RowCount - 1).Cells(4).Value = "********"
                                            .Rows(.RowCount - 1).Cells(4).Tag = objnetcredential.Password
                                            objnetcredential = Nothing
                                        Else
                                            WriteToLog(MODULE_NAME, "LoadDomainDetailsInGrid", "Stored profile for the username '" & .Rows(.RowCount - 1).Cells(3).Value.ToString & "' not available.", 0, "")
                                        End If
                                    End If

                                    ' Every loaded row starts as not connected in red; only mode 1
                                    ' recomputes the status.
                                    .Rows(.RowCount - 1).Cells(5).Value = NOT_CONNECTED
                                    .Rows(.RowCount - 1).Cells(5).Style.ForeColor = Color.Red

                                    .Rows(.RowCount - 1).Cells(6).Value = objrow("DC Input Option")
                                    .Rows(.RowCount - 1).Cells(7).Value = objrow("Is Credential Stored")
                                    .Rows(.RowCount - 1).Cells(8).Value = objrow("Created Date")
                                    .Rows(.RowCount - 1).Cells(9).Value = objrow("Modified Date")
                                    .Rows(.RowCount - 1).Cells(10).Value = objrow("GPO Tracking")
                                    .Rows(.RowCount - 1).Cells(11).Value = objrow("Event Log Collection")
                                Next
                            End With
                        End If
                    End If
                    objTable = Nothing
                End If

            Catch ex As Exception
                WriteToLog(MODULE_NAME, "LoadDomainDetailsInGrid", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Decides connection status from the shared lookup without contacting the DC. It is True
        ''' only when the lookup holds DCName upper-cased, the stored user equals strUserName
        ''' ignoring case, and password presence matches: no user needs no password, a user needs a
        ''' non-empty one. Otherwise the function ends without Return and yields False. Example with
        ''' lookup "DC1.CORP" mapped to "admin": ("dc1.corp", "ADMIN", "x") gives True, ("dc1.corp",
        ''' "ADMIN", "") gives False.
        ''' </summary>
        Private Function IsConnectedDC(ByVal DCName As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean
            If SharedDefinitions.StringLookup IsNot Nothing AndAlso SharedDefinitions.StringLookup.ContainsKey(DCName.ToUpper()) AndAlso String.Equals(SharedDefinitions.StringLookup(DCName.ToUpper()), strUserName, StringComparison.InvariantCultureIgnoreCase) Then
                If String.IsNullOrEmpty(strUserName) Then
                    Return String.IsNullOrEmpty(strPassword)
                Else
                    Return Not String.IsNullOrEmpty(strPassword)
                End If
            End If
        End Function
        Public Function ADsOpenObject(ByVal strDomainName As String, ByVal strHostName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnShowMessage As Boolean, Optional blnReturnErrorInfo As Boolean = False, Optional ByRef varErrorInfo As Object = Nothing) As Boolean
            ' 
            ' Purpose: Connects the remote host with the supplied credentials and returns true/false.
            ' Inputs:  strHostName       - Host name to connect to
            '          strUserName       - User credential
            '             strPassword       - Password which is related to the user name.
            '             blnShowMessage    - Show message window if error occurs
            ' Outputs: True/False       - Value indicates success/failure
            ' 
            Dim ObjLDAP As Object
            Dim iERRCode As Integer
            Dim strERRDesc As String
            Dim strMessageString As String
            Dim strDomainPathName As String
            Dim objGeneralDSO As Object
            Dim objSpecific As Object
            Dim blnReturn As Boolean

            strDomainPathName = ""
            Try
                Cursor.Current = Cursors.WaitCursor
                blnReturn = True
                strDomainPathName = "LDAP://" & strHostName & "/RootDSE"
                If String.IsNullOrEmpty(strUserName) Then
                    strMessageString = Environment.UserDomainName & "\" & Environment.UserName
                    objGeneralDSO = GetObject(strDomainPathName)
                    ' Removing "RootDSE" leaves the trailing slash, so appending the naming
                    ' context gives the domain path directly.
                    strDomainPathName = Replace(strDomainPathName, "RootDSE", "") & objGeneralDSO.Get("defaultNamingContext")
                    objSpecific = GetObject(strDomainPathName)
                Else
                    ObjLDAP = GetObject("LDAP:")
                    strMessageString = strUserName
                    objGeneralDSO = ObjLDAP.OpenDSObject(strDomainPathName, strUserName, strPassword, 1)
                    strDomainPathName = Replace(strDomainPathName, "RootDSE", "") & objGeneralDSO.Get("defaultNamingContext")
                    objSpecific = ObjLDAP.OpenDSObject(strDomainPathName, strUserName, strPassword, 1)
                End If
            Catch ex As Exception
                blnReturn = False
                ' Inside a Catch the Err object reflects the caught exception, so its number and
                ' description are available here.
                iERRCode = Err.Number
                strERRDesc = Err.Description
                ' Error details go back as a two-element array: index 0 the error number, index 1
                ' the description.
                If blnReturnErrorInfo = True Then
                    varErrorInfo = New Object(1) {}
                    varErrorInfo(0) = iERRCode
                    varErrorInfo(1) = strERRDesc
                End If
                If blnShowMessage = True Then
                    MessageBox.Show("The following error occurred while connecting to " & strDomainName & " Domain:" & vbCrLf & strERRDesc, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Finally
                ' The Finally resets the wait cursor and sets the result on both the success and
                ' the failure path.
                ObjLDAP = Nothing
                objGeneralDSO = Nothing
                objSpecific = Nothing
                Cursor.Current = Cursors.Default
                ADsOpenObject = blnReturn
            End Try
        End Function
        ''' <summary>
        ''' Fixed English names with January at index 0, independent of the current culture.
        ''' </summary>
        Public Function GetMonthNames() As String()
            Dim strMonths(11) As String
            strMonths(0) = "January"
            strMonths(1) = "February"
            strMonths(2) = "March"
            strMonths(3) = "April"
            strMonths(4) = "May"
            strMonths(5) = "June"
            strMonths(6) = "July"
            strMonths(7) = "August"
            strMonths(8) = "September"
            strMonths(9) = "October"
            strMonths(10) = "November"
            strMonths(11) = "December"
            Return strMonths
        End Function

        Public Function GetAndValidateEmailAddress(ByVal ToTextBox As RichTextBox, ByRef strToAddress As String) As Boolean
            ' 
            ' Purpose: Resolves the ';' separated entries of the text box to e-mail addresses
            '          and validates them.
            ' 
            Dim strArray() As String = New String(-1) {}
            Dim i As Int32
            Dim bReturn As Boolean = False
            Dim objAD As Pelvera.DirectoryServices.ActiveDirectory
            Try
                If Not String.IsNullOrEmpty(ToTextBox.Text.Trim) Then
                    strArray = ToTextBox.Text.Split(New [Char]() {";"c})
                    For i = 0 To strArray.GetUpperBound(0)
                        If Not String.IsNullOrEmpty(strArray(i)) Then
                            If strArray(i).Contains("@") Then
                                ' strToAddress serves as the scratch value for each entry, and the
                                ' array slot takes it after the branch.
                                strToAddress = strArray(i).Trim
                            Else
                                ' A new directory helper is created for each entry that needs
                                ' resolving.
                                objAD = New Pelvera.DirectoryServices.ActiveDirectory("Active Directory Change Tracker", "Active Directory Change Tracker", Product.CurrentPath("ADChangeTrackerErrorLog.Log"))
                                objAD.GetEMailAddressForADObjects(strArray(i).Trim, strToAddress)
                            End If
                            strArray(i) = strToAddress
                        Else
                            strArray(i) = String.Empty
                        End If
                        If Not IsValidEmailAddress(strArray(i)) Then
                            strArray(i) = String.Empty
                        End If
                    Next
                    ' Set before joining; the joining loop below turns it back to False if any
                    ' slot is empty.
                    bReturn = True
                Else
                    bReturn = False
                End If
                ' The output is rebuilt from the validated slots, so the caller never gets the raw
                ' text back.
                strToAddress = ""
                For i = 0 To strArray.GetUpperBound(0)
                    If String.IsNullOrEmpty(strArray(i)) Then
                        bReturn = False
                    ElseIf i = 0 Then
                        strToAddress = strToAddress & strArray(i)
                    Else
                        strToAddress = strToAddress & ";" & strArray(i)
                    End If
                Next
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetFromAddress", ex.Message, 0, "")
                ' On an exception the output is cleared.
                strToAddress = ""
            Finally
                GetAndValidateEmailAddress = bReturn
            End Try
        End Function
        Friend Function IsValidEmailAddress(ByVal EmailAddress As String) As Boolean
            Dim strArray() As String = New String(-1) {}
            Dim bReturn As Boolean = False
            Try
                Dim expression As [String] = "^(?("")("".+?""@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))" _
                           & "(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$"
                bReturn = Regex.IsMatch(EmailAddress, expression)
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "IsValidMailAddress", ex.Message, 0, "")
                bReturn = False
            Finally
                IsValidEmailAddress = bReturn
            End Try
        End Function

        ''' <summary>
        ''' Returns True when the scheduler's Job lookup for strTaskName runs without raising. Under
        ''' On Error Resume Next a failed CreateObject or handle assignment is logged and cleared,
        ''' after which the Job call on a Nothing scheduler raises and the result stays False. It
        ''' performs the same steps as IsTaskExists without the empty-name guard.
        ''' </summary>
        Friend Function LoadTaskJob(ByVal strTaskName As String) As Boolean
            On Error Resume Next
            LoadTaskJob = False
            Err.Clear()
            Dim objJob As Object
            Dim objJobScheduler As Object = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
            objJobScheduler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
            ' Catches failure of CreateObject or of setting the handle; logging and clearing it
            ' leaves the check below to see only the Job lookup.
            If Err.Number <> 0 Then
                WriteToLog("ModGlob", "IsTaskExists", Err.Description, Err.Number, "")
                Err.Clear()
            End If
            Err.Clear()
            ' Existence is judged solely by whether this call raised; the returned job object is
            ' not inspected.
            objJob = objJobScheduler.Job(strTaskName)
            If Err.Number = 0 Then
                LoadTaskJob = True
            End If
            objJobScheduler = Nothing
            objJob = Nothing
        End Function

        ''' <summary>
        ''' Same check as LoadTaskJob, but an empty name returns False without creating the
        ''' scheduler. Len(Nothing) is 0 in VB, so Nothing also takes the early exit. The ByRef name
        ''' is not changed.
        ''' </summary>
        Public Function IsTaskExists(ByRef strTaskName As String) As Boolean
            On Error Resume Next
            IsTaskExists = False
            If Len(strTaskName) = 0 Then
                Exit Function
            End If
            Err.Clear()
            Dim objJob As Object
            Dim objJobScheduler As Object = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
            objJobScheduler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
            If Err.Number <> 0 Then
                WriteToLog("ModGlob", "IsTaskExists", Err.Description, Err.Number, "")
                Err.Clear()
            End If
            Err.Clear()
            objJob = objJobScheduler.Job(strTaskName)
            If Err.Number = 0 Then
                IsTaskExists = True
            End If
            objJobScheduler = Nothing
            objJob = Nothing
        End Function

        ''' <summary>
        ''' Returns the tblTaskExportSettings rows whose Task Name equals TaskNAme, read from the
        ''' server settings XML. Nothing comes back when the file or table is missing, the table is
        ''' empty, or an exception is logged; an existing table with no match yields an empty array
        ''' rather than Nothing.
        ''' </summary>
        Public Function GetExportSettingsforTaskFromXML(ByVal TaskNAme As String) As DataRow()
            Dim objRows() As DataRow
            Dim objds As New DataSet
            Dim objdt As New DataTable("tblTaskExportSettings")
            Dim strSettingsFilePath As String = ""
            objRows = Nothing
            Try
                ' strSettingsFilePath is empty at this point, so the path always resolves to the
                ' server settings file.
                If String.IsNullOrEmpty(strSettingsFilePath) Then
                    Dim strConfigFile As String
                    strConfigFile = "ServerSettings.XML"
                    strSettingsFilePath = Product.ApplicationSettingsPath(strConfigFile)
                End If
                ' Shapes the local table only; the rows come from the table ReadXml builds from
                ' the file.
                SetReportHeader("Task Export Settings", objdt)
                If System.IO.File.Exists(strSettingsFilePath) = True Then
                    objds.ReadXml(strSettingsFilePath)
                    objdt = objds.Tables("tblTaskExportSettings")
                    If Not objdt Is Nothing Then
                        If objdt.Rows.Count > 0 Then
                            objRows = objdt.Select("[Task Name]=" & Quotes(TaskNAme))
                        End If
                    End If
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetExportSettingsforTaskFromXML", ex.Message, 0, "")
                objRows = Nothing
            Finally
                If Not objdt Is Nothing Then
                    objdt.Dispose()
                    objds.Dispose()
                End If
            End Try
            GetExportSettingsforTaskFromXML = objRows
        End Function

        ''' <summary>
        ''' Monday is index 0 and Sunday index 6, unlike DayOfWeek where Sunday is 0, so convert
        ''' before indexing this array from a DateTime.
        ''' </summary>
        Public Function GetWeekDayNames() As String()
            Dim strWeekDays(6) As String
            strWeekDays(0) = "Monday"
            strWeekDays(1) = "Tuesday"
            strWeekDays(2) = "Wednesday"
            strWeekDays(3) = "Thursday"
            strWeekDays(4) = "Friday"
            strWeekDays(5) = "Saturday"
            strWeekDays(6) = "Sunday"
            Return strWeekDays
        End Function

        ''' <summary>
        ''' Twelve-hour time with the current culture's designator; for example 14:05 gives "02:05
        ''' PM" under en-US.
        ''' </summary>
        Public Function MakeTime(ByVal aDate As DateTime) As String
            Return aDate.ToString("hh:mm tt")
        End Function

        ''' <summary>
        ''' Copies the first schedule of the named task into ATaskInfo. Because of On Error Resume
        ''' Next, any failing COM call or conversion is skipped and the affected fields keep their
        ''' previous values. The result is False only when ATaskInfo is Nothing or the scheduler
        ''' could not be created or given its handle; a missing task still returns True. The first
        ''' Select reads type-specific fields, the second reads dates and repetition for types 0 to
        ''' 4.
        ''' </summary>
        Public Function GetTaskDetails(ByRef strTaskName As String, ByRef ATaskInfo As ScheduledTaskSettings) As Boolean
            On Error Resume Next
            Dim bReturn As Boolean
            Dim objJob As Object
            Dim objJobScheduler As Object
            Dim objSchedule As Object
            Dim varRunWeek As Object
            Dim varDuration As Object = Nothing
            Dim varInterval As Object = Nothing
            Dim varMonths As Object = Nothing
            Dim varWeekDays As Object = Nothing
            varRunWeek = Nothing
            bReturn = True
            ' With no object to fill, return False before creating anything.
            If ATaskInfo Is Nothing Then
                bReturn = False
                Exit Function
            End If
            Err.Clear()
            objJobScheduler = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
            objJobScheduler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
            If Err.Number <> 0 Then
                WriteToLog("ModGlob", "GetTaskDetails", Err.Description, Err.Number, "")
                Err.Clear()
                bReturn = False
            End If
            ' Reading continues even after a creation failure; every later call then fails and is
            ' skipped.
            ATaskInfo.TaskName = strTaskName
            objJob = objJobScheduler.Job(strTaskName)
            ATaskInfo.TaskStatus = objJob.Status
            objSchedule = objJob.Schedule(1)
            ATaskInfo.RunAs = objJob.Account
            ATaskInfo.ScheduleType = objSchedule.ScheduleType
            ' Per type: 0 reads a days interval, 1 the week interval plus a second value into
            ' MaxIntervalValue, 2 the day of month and months, 3 the week of month, weekdays and
            ' months, 4 a formatted start date, 7 two idle-time values from the job itself. Types
            ' 5 and 6 read nothing here.
            Select Case objSchedule.ScheduleType
                Case 0
                    objSchedule.GetDaysInterval(ATaskInfo.Interval)
                Case 1
                    objSchedule.GetWeekInfo(varInterval, varDuration)
                    ATaskInfo.Interval = varInterval
                    ATaskInfo.MaxIntervalValue = varDuration
                Case 2
                    objSchedule.GetMonthlyDateInfo(varInterval, varMonths)
                    ATaskInfo.Interval = varInterval
                    ATaskInfo.SelectedMonths = varMonths
                Case 3
                    objSchedule.GetMonthlyDOWInfo(varRunWeek, varWeekDays, varMonths)
                    ATaskInfo.RunWeek = varRunWeek
                    ATaskInfo.WeekDays = varWeekDays
                    ATaskInfo.SelectedMonths = varMonths
                Case 4
                    ' Type 4 also falls into the second Select below, which overwrites StartDate
                    ' with the parsed short date.
                    ATaskInfo.StartDate = FormatScheduleDate(objSchedule.StartDate)
                Case 7
                    objJob.GetTaskIdleTime(varInterval, varMonths)
                    ATaskInfo.Interval = varInterval
                    ATaskInfo.MaxIntervalValue = varMonths
            End Select
            Select Case objSchedule.ScheduleType
                Case 0, 1, 2, 3, 4
                    ' The scheduler holds month-first dates; they are handed on in the current
                    ' culture's form, which CDate reads back when the task is saved.
                    ATaskInfo.StartDate = Date.ParseExact(objSchedule.StartDate, "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture).ToShortDateString()
                    ' A blank or unparseable end date makes ParseExact raise; the error is skipped
                    ' and EndDate keeps what it held before, while EndDateSelected below becomes
                    ' False for an empty end date.
                    ATaskInfo.EndDate = Date.ParseExact(objSchedule.EndDate, "MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture).ToShortDateString()
                    ' StartTime joins the culture-form start date and the scheduler's time text
                    ' with a space; SaveTask hands StartTime to the schedule as it is.
                    ATaskInfo.StartTime = ATaskInfo.StartDate & " " & objSchedule.StartTime
                    ATaskInfo.EndDateSelected = (objSchedule.EndDate <> "")
                    ' The first out value becomes RepeatCount and the second RepeatDuration, while
                    ' SaveTask passes RepeatDuration first and RepeatCount second to
                    ' SetRepeatTask; mind both orders when editing either method.
                    objSchedule.GetRepeatTask(varInterval, varDuration, ATaskInfo.RepeatFlag)
                    ATaskInfo.RepeatCount = varInterval
                    ATaskInfo.RepeatDuration = varDuration
                    ' Repetition counts as on only when both numbers are non-zero.
                    ATaskInfo.RepeatTask = (ATaskInfo.RepeatCount <> 0 And ATaskInfo.RepeatDuration <> 0)
                ' Types outside 0 to 4 carry no date range or repetition.
                Case Else
                    ATaskInfo.EndDateSelected = False
                    ATaskInfo.RepeatTask = False
            End Select
            objSchedule = Nothing
            objJob = Nothing
            objJobScheduler = Nothing
            objJobScheduler = Nothing
            Return bReturn
        End Function

        ''' <summary>
        ''' Converts a month-first date of the form M/D/Y, or M-D-Y when no slash is found, into
        ''' "D-MonthName-Y". InStr returns 0 without the separator, so Mid with length -1 raises and
        ''' the slash branch is abandoned for the dash one. Example: month 3 and day 7 give
        ''' "7-March-" followed by the year under an English culture, since MonthName follows the
        ''' current culture.
        ''' </summary>
        Private Function FormatScheduleDate(ByVal strDate As String) As String
            On Error Resume Next
            Err.Clear()
            Dim iDay As Short
            Dim iMonth As Short = CShort(Mid(strDate, 1, InStr(strDate, "/") - 1))
            Dim iYear As Short
            If Err.Number = 0 Then
                strDate = Mid(strDate, InStr(strDate, "/") + 1)
                iDay = CShort(Mid(strDate, 1, InStr(strDate, "/") - 1))
                strDate = Mid(strDate, InStr(strDate, "/") + 1)
                iYear = CShort(strDate)
            Else
                Err.Clear()
                iMonth = CShort(Mid(strDate, 1, InStr(strDate, "-") - 1))
                If Err.Number = 0 Then
                    strDate = Mid(strDate, InStr(strDate, "-") + 1)
                    iDay = CShort(Mid(strDate, 1, InStr(strDate, "-") - 1))
                    strDate = Mid(strDate, InStr(strDate, "-") + 1)
                    iYear = CShort(strDate)
                End If
            End If
            Return iDay & "-" & MonthName(iMonth, False) & "-" & iYear
        End Function

        ''' <summary>
        ''' Creates (iMode False) or edits (iMode True) a scheduled task from ATaskInfo: adds the
        ''' task if new, opens it for editing, sets account, program and parameters, writes schedule
        ''' 1 by type, then date range and repetition, and commits with SaveTask. Returns False when
        ''' the scheduler cannot be created, the new task cannot be added, or the commit fails;
        ''' other failures are skipped by On Error Resume Next. ATaskInfo is ByRef, and its
        ''' EndDateSelected and RepeatTask are reset for types above 4.
        ''' </summary>
        Public Function SaveTask(ByVal iMode As Boolean, ByRef ATaskInfo As ScheduledTaskSettings) As Boolean
            On Error Resume Next
            Dim bReturn As Boolean = True
            Err.Clear()
            Dim objTask As Object
            Dim objJobScheduler As Object = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
            Dim objSchedule As Object
            Dim iValue As Integer
            ' Only CreateObject can have failed here; the default cursor is restored and False
            ' returned.
            If Err.Number <> 0 Then
                WriteToLog("ModGlob", "SaveTask", Err.Description, Err.Number, "")
                Cursor.Current = Cursors.Default
                bReturn = False
                Exit Function
            End If
            objJobScheduler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
            Dim strTemp As String
            Dim varSecond As Object
            Dim varFirst As Object
            Dim varMonths As Object
            Dim iWeekDays As Integer
            If Not iMode Then
                strTemp = ATaskInfo.TaskName
                objJobScheduler.AddTask(ATaskInfo.TaskName)
                ' A task that cannot be added stops the save before any editing.
                If Err.Number <> 0 Then
                    WriteToLog("ModGlob", "SaveTask", Err.Description, Err.Number, "")
                    Cursor.Current = Cursors.Default
                    bReturn = False
                    Exit Function
                End If
            End If
            objTask = objJobScheduler.EditTask(ATaskInfo.TaskName)
            If ATaskInfo.RunAs <> "" Then
                ' The account changes only with a real password: a password of "." or all
                ' whitespace leaves the task's stored Account and Password as they are.
                If Not (ATaskInfo.Password = ".") And Len(Trim(ATaskInfo.Password)) > 0 Then
                    objTask.Account = ATaskInfo.RunAs
                    strTemp = ATaskInfo.RunAs
                    objTask.Password = ATaskInfo.Password
                    strTemp = ATaskInfo.Password
                End If
            End If
            ' Program path and parameters are written for new tasks and for edited tasks flagged
            ' IsReCreated; a plain edit keeps the existing command.
            If Not iMode OrElse ATaskInfo.IsReCreated Then
                objTask.ApplicationName = Product.ProgramFilePath("ADChangeTrackerReporter.Exe")
                objTask.Parameters = ATaskInfo.TaskParameters
            End If
            ' Clearing here drops any error from editing or account setup, so only the commit
            ' below decides the result.
            Err.Clear()
            objSchedule = objTask.EditSchedule(1)
            ' Type numbers match GetTaskDetails; 4, 5 and 6 only set the type, while 7 also sets
            ' idle time using Interval for both arguments.
            Select Case ATaskInfo.ScheduleType
                Case 0
                    objSchedule.SetDaysInterval(ATaskInfo.Interval)
                    varFirst = ATaskInfo.Interval
                Case 1
                    objSchedule.SetWeekInfo(ATaskInfo.Interval, ATaskInfo.MaxIntervalValue)
                    varFirst = ATaskInfo.Interval
                    varSecond = ATaskInfo.MaxIntervalValue
                Case 2
                    iValue = ATaskInfo.Interval
                    varSecond = ATaskInfo.SelectedMonths
                    objSchedule.SetMonthlyDateInfo(iValue, varSecond)
                Case 3
                    iValue = ATaskInfo.RunWeek
                    iWeekDays = ATaskInfo.WeekDays
                    varMonths = ATaskInfo.SelectedMonths
                    ' SetMonthlyDOWInfo takes weekdays before the week number, whereas
                    ' GetMonthlyDOWInfo in GetTaskDetails returns the week first.
                    objSchedule.SetMonthlyDOWInfo(iWeekDays, iValue, varMonths)
                Case 4
                    objSchedule.ScheduleType = 4
                Case 5
                    objSchedule.ScheduleType = 5
                Case 6
                    objSchedule.ScheduleType = 6
                Case 7
                    objSchedule.ScheduleType = 7
                    iValue = ATaskInfo.Interval
                    objTask.SetTaskIdleTime(iValue, iValue)
            End Select
            Select Case ATaskInfo.ScheduleType
                Case 0, 1, 2, 3, 4
                    ' This reverses the conversion in GetTaskDetails; an end date is converted the
                    ' same way only when EndDateSelected is set.
                    strTemp = CDate(ATaskInfo.StartDate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
                    objSchedule.StartDate = strTemp
                    strTemp = ATaskInfo.StartTime
                    objSchedule.StartTime = strTemp
                    If ATaskInfo.EndDateSelected Then
                        strTemp = CDate(ATaskInfo.EndDate).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
                        objSchedule.EndDate = strTemp
                    Else
                        objSchedule.EndDate = ""
                    End If
                    If ATaskInfo.RepeatTask Then
                        objSchedule.SetRepeatTask(ATaskInfo.RepeatDuration, ATaskInfo.RepeatCount, ATaskInfo.RepeatFlag)
                        varFirst = ATaskInfo.RepeatDuration
                        varSecond = ATaskInfo.RepeatCount
                        iValue = ATaskInfo.RepeatFlag
                        objSchedule.SetRepeatTask(varFirst, varSecond, iValue)
                    Else
                        ' Zeros turn repetition off.
                        objSchedule.SetRepeatTask(0, 0, 0)
                    End If
                ' Types above 4 carry no start, end or repetition, and the ByRef settings object
                ' is updated to match.
                Case Else
                    objSchedule.StartDate = String.Empty
                    objSchedule.StartTime = String.Empty
                    objSchedule.EndDate = String.Empty
                    ATaskInfo.EndDateSelected = False
                    ATaskInfo.RepeatTask = False
                    objSchedule.SetRepeatTask(0, 0, 0)
            End Select
            Err.Clear()
            ' Commits all edits; on failure the message shown includes Err.Description and differs
            ' only in whether the task is new.
            objJobScheduler.SaveTask()
            If Err.Number <> 0 Then
                bReturn = False
                If Not iMode Then
                    MessageBox.Show("The new task has been created, but may not run because the account information could not be set." & vbCrLf & "The specific error is:" & vbCrLf & Err.Description & vbCrLf, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("The task may not run because the account information could not be set." & vbCrLf & "The specific error is:" & vbCrLf & Err.Description & vbCrLf, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
            objJobScheduler = Nothing
            objTask = Nothing
            objSchedule = Nothing
            Return bReturn
        End Function

        ''' <summary>
        ''' Starts a task after confirming it exists; IsTaskExists creates its own scheduler
        ''' instance, so two COM objects are made per call. A missing task or any exception gives
        ''' False; StartTask counts as successful when it does not raise.
        ''' </summary>
        Friend Function RunScheduledTask(ByVal strTaskName As String) As Boolean
            Dim objJobScheduler
            Dim bReturn As Boolean

            objJobScheduler = Nothing
            Try
                objJobScheduler = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
                objJobScheduler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
                If IsTaskExists(strTaskName) = True Then
                    'Run Task
                    objJobScheduler.StartTask(strTaskName)
                    bReturn = True
                Else
                    bReturn = False
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "RunTask", ex.Message, 0, "")
                bReturn = False
            Finally
                objJobScheduler = Nothing
                RunScheduledTask = bReturn
            End Try
        End Function

        ''' <summary>
        ''' Mirror of RunScheduledTask that calls StopTask; its log entries also carry the label
        ''' "RunTask".
        ''' </summary>
        Friend Function StopScheduledTask(ByVal strTaskName As String) As Boolean
            Dim objJobScheduler
            Dim bReturn As Boolean

            objJobScheduler = Nothing
            Try
                objJobScheduler = CreateObject("ADCTSCHEDULEMGR.JobScheduler")
                objJobScheduler.ScheduleHandle = "ADCTScheduleMgrLIB_1286"
                If IsTaskExists(strTaskName) = True Then
                    'Stop Task
                    objJobScheduler.StopTask(strTaskName)
                    bReturn = True
                Else
                    bReturn = False
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "RunTask", ex.Message, 0, "")
                bReturn = False
            Finally
                objJobScheduler = Nothing
                StopScheduledTask = bReturn
            End Try
        End Function

        ''' <summary>
        ''' Shows the license component's about screen, then copies license facts into Product's
        ''' shared fields. The CheckLicense flag sets the evaluation state: 2, 3 or 4 mark a full
        ''' license, any other non-zero value marks evaluation, and 0 leaves IsEvalVersion
        ''' unchanged. The print notice is assembled from the licensed period and unit count; for
        ''' example a period of 30 with 100 units named "objects" gives a 30-day notice limited to
        ''' the first 100 objects.
        ''' </summary>
        Public Sub ShowAboutScreenFromLicenseComponent1(ByRef OwnerForm As Object, ByVal ISAtAtartUp As Boolean, ByVal Productogo As System.Drawing.Image)
            ' 
            ' Purpose: Get available licence type from Licence.
            ' Inputs:  none
            ' Returns: none
            ' 
            Dim iEvalFlag As Int32
            Try
                Dim objAbout As New LicenseComponent.LicenseProvider
                With objAbout
                    .ShowAboutScreen(OwnerForm, ISAtAtartUp, Productogo, Product.ProgramFilePath(""), Product.CurrentPath(""))
                    iEvalFlag = .CheckLicense("ADChangeTracker", "2.3", 1)
                    If iEvalFlag <> 0 Then
                        If iEvalFlag = 2 Or iEvalFlag = 4 Then
                            Product.IsEvalVersion = False
                        ElseIf iEvalFlag = 3 Then
                            Product.IsEvalVersion = False
                        Else
                            Product.IsEvalVersion = True
                        End If
                    End If
                    Product.giEvalFlag = iEvalFlag
                    ' Both the expired flag and LicenseType take the result of
                    ' CheckLicenseEventEx, so the component is asked twice for the same value.
                    Product.gIsEvalPeriodExpired = .CheckLicenseEventEx()
                    Product.gstrCustomerName = .CustomerName()
                    Product.LicenseType = .CheckLicenseEventEx()
                    Product.LicenseDisplayName = .LicenseDisplayName()
                    Product.LicenseDescription = .LicenseDescription()
                    Product.gstrNumLicense = .Licenses()
                    Product.gstrTotalPeriod = CStr(.LicensePeriod())
                    Product.gstrTotalNumberOfUnits = .LicensedUnits()
                    Product.strUnitDisplayName = .LicensedUnitsDisplayName()
                    Product.giCurrentEvalDay = .LicenseEffectiveDate()

                    Product.gstrPrintAlert = "This is a " & Product.gstrTotalPeriod & _
                                                "-day evaluation copy of Active Directory Change Tracker." & vbCrLf & _
                                                "This evaluation version previews / prints only the first " & _
                                                Product.gstrTotalNumberOfUnits & " " & Product.strUnitDisplayName & _
                                                "."
                End With
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "ShowAboutScreenFromLicenseComponent", ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Runs strQuery against the named database and binds the result to Grd. The grid is
        ''' unbound and its columns cleared first, and redraw of the parent is locked when Parent is
        ''' given. At label L0 the last column is set to fill, the grid sorted by its first column,
        ''' the connection closed, redraw unlocked and the cursor restored. Errors jump to L1, which
        ''' resumes past error 3265, shows others in a message box, and resumes at L0 so cleanup
        ''' still runs. An empty query returns before anything changes.
        ''' </summary>
        Public Sub FillDGridEx(ByRef Grd As DataGridView, ByVal strQuery As String, ByVal strSQLDBName As String, Optional Parent As Form = Nothing)
            ' 
            ' Purpose: Executes the given query and shows the result in
            '          the specified grid.
            '             Displays a message to the user if the query
            '             raises error during execution.
            ' Inputs:  Grd           - DataGrid name
            '          strQuery      - SQL Query  
            ' 
            On Error GoTo L1
            Dim objDA As SqlClient.SqlDataAdapter
            Dim objcn As SqlClient.SqlConnection = Nothing
            objDA = Nothing
            Dim dsData As DataSet = Nothing
            If String.IsNullOrEmpty(strQuery) Then
                Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor
            ' Unbinding and clearing columns run with errors suppressed, so a failure here does
            ' not reach L1.
            On Error Resume Next
            Grd.DataSource = Nothing
            Grd.Columns.Clear()
            On Error GoTo L1
            Dim strMsg As String
            Dim lngWinHandle As IntPtr
            ' The Parent argument only decides whether to lock; the handle locked is that of
            ' Grd.Parent.
            If Not Parent Is Nothing Then
                Grd.Parent.Refresh()
                lngWinHandle = Grd.Parent.Handle
                LockWindowUpdate(lngWinHandle.ToInt32())
            End If
            ' When the connection cannot be opened the grid stays empty and control falls through
            ' to the L0 cleanup.
            If OpenSQLConnection(strSQLDBName, objcn, "", "") = True Then
                objDA = New SqlClient.SqlDataAdapter(strQuery, objcn)
                dsData = New DataSet
                objDA.Fill(dsData, "ResultTable")
                Err.Clear()

                ' Both branches bind the same table, so an empty result still gives the grid its
                ' columns. The name differs in case from "ResultTable" and is still found, because
                ' DataSet table lookup ignores case when only one table matches.
                If dsData.Tables("ResultTable").Rows.Count > 0 Then
                    Grd.DataSource = dsData.Tables("Resulttable")
                Else
                    Grd.DataSource = dsData.Tables("Resulttable")
                End If
                CloseSQLCOnnection(objcn)
            End If

L0:
            If Grd.ColumnCount > 0 Then
                ' The last column stretches to fill the grid, and its minimum width is set to the
                ' first column's current width.
                Grd.Columns(Grd.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Grd.Columns(Grd.ColumnCount - 1).MinimumWidth = Grd.Columns(0).Width
            End If
            On Error Resume Next
            Err.Clear()
            Grd.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' Sorting by column 0 needs at least one column; on an empty grid the error is
            ' skipped.
            Grd.Sort(Grd.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
            If objcn Is Nothing = False Then
                CloseSQLCOnnection(objcn)
            End If
            ' Released on every path through L0, whether or not a lock was taken, using 0 as the
            ' no-window handle.
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
            Exit Sub
L1:
            ' Error 3265 resumes at the statement after the failing one; any other error is shown
            ' and control goes to L0 for cleanup.
            If Err.Number <> 0 Then
                If Err.Number = 3265 Then
                    Resume Next
                End If
                strMsg = "The following error occurred while displaying information:" & vbCrLf & Err.Description
                MsgBox(strMsg, MsgBoxStyle.Exclamation, "ADChangeTracker")
            End If
            Resume L0
        End Sub

        ''' <summary>
        ''' Streams query rows into an unbound grid through a SqlDataReader on a connection the
        ''' caller opened and still owns; nothing happens if it is not open. Columns are created and
        ''' typed from the reader only when the grid has fewer columns than the result has fields,
        ''' otherwise existing columns are reused. Rows are appended after any existing ones, and
        ''' the connection is left open.
        ''' </summary>
        Public Sub FillGridOneByOne(ByRef objGrid As DataGridView, ByVal strQuery As String, ByVal objcn As SqlClient.SqlConnection)
            ' 
            ' Purpose: Adds the records of the query result to the grid one by one
            ' Inputs:  objGrid       - DataGrid name
            '          strQuery      - SQL Query  
            ' Outputs: none
            ' 
            Dim i As Int32
            Dim objDR As SqlClient.SqlDataReader
            Dim values() As Object

            Try

                objGrid.DataSource = Nothing

                If objcn.State = ConnectionState.Open Then
                    objDR = OpenDataReaderWithQuery(strQuery, objcn, "FillGridOneByOne")
                    If Not objDR Is Nothing Then

                        ' Setting ColumnCount adds columns up to the field count, and every header
                        ' is rewritten from the reader's field names, trimmed.
                        If objGrid.ColumnCount = 0 Or objGrid.ColumnCount < objDR.FieldCount Then
                            objGrid.ColumnCount = objDR.FieldCount
                            For i = 0 To objDR.FieldCount - 1
                                objGrid.Columns(i).HeaderText = Trim$(objDR.GetName(i))
                                ' Int32 fields get an Int64 value type, DateTime fields Date and
                                ' strings String; other field types keep the column's default. The
                                ' value type governs how cells are formatted and compared when the
                                ' grid sorts.
                                If String.Compare(objDR.GetFieldType(i).Name, "int32", True) = 0 Then
                                    objGrid.Columns(i).ValueType = GetType(Int64)
                                ElseIf String.Compare(objDR.GetFieldType(i).Name, "Datetime", True) = 0 Then
                                    objGrid.Columns(i).ValueType = GetType(Date)
                                ElseIf String.Compare(objDR.GetFieldType(i).Name, "String", True) = 0 Then
                                    objGrid.Columns(i).ValueType = GetType(String)
                                End If
                            Next
                        End If

                        Do While objDR.Read()

                            values = Nothing
                            ' Array.Resize on Nothing creates a fresh array of FieldCount slots
                            ' for GetValues to fill.
                            Array.Resize(values, objDR.FieldCount)

                            objDR.GetValues(values)
                            ' Works because the grid has at least FieldCount columns; the array
                            ' fills cells from left to right.
                            objGrid.Rows.Add(values)

                            values = Nothing
                        Loop

                        objDR.Close()
                        objDR = Nothing
                    End If
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "FillGridOneByOne", ex.Message, 0, "")

            End Try
        End Sub

        ''' <summary>
        ''' Copies a grid into a new table made of its visible columns, named by header text;
        ''' whatever objDt referred to is replaced. Each grid row becomes one DataRow with visible
        ''' cells placed left to right. Example: columns A visible, B hidden, C visible give a table
        ''' with A and C holding cells 0 and 2. Two visible columns with the same header raise
        ''' DuplicateNameException, logged as False. A grid allowing user-added rows also
        ''' contributes its empty new row.
        ''' </summary>
        Public Function LoadDataFromGridToDataTable(ByVal objGrd As DataGridView, ByRef objDt As DataTable) As Boolean
            ' 
            ' Purpose: To load datas from grid to DataTable.
            ' Inputs:  objGrd - The object reference of DataGrid to take values
            '          objDt - The object reference of DataTable to fill value
            ' Returns: none
            '
            Dim ocol As DataGridViewColumn
            Dim orow As DataGridViewRow
            Dim dr As DataRow
            Dim jj, ii As Integer
            Dim blnRtnValue As Boolean = False

            Try
                objDt = Nothing
                If objDt Is Nothing Then
                    objDt = New DataTable
                End If
                For Each ocol In objGrd.Columns
                    If ocol.Visible = True Then
                        ' Columns added by name alone are String-typed, so every value is stored
                        ' as text.
                        objDt.Columns.Add(ocol.HeaderText)
                    End If
                Next
                For Each orow In objGrd.Rows
                    dr = objDt.NewRow
                    jj = 0
                    For ii = 0 To orow.Cells.Count - 1

                        ' Visibility is checked per cell, so the cell index ii and the table
                        ' column jj advance separately.
                        If orow.Cells(ii).Visible = True Then
                            dr(jj) = orow.Cells(ii).Value
                            jj = jj + 1
                        End If
                    Next
                    objDt.Rows.Add(dr)
                    dr = Nothing
                Next
                blnRtnValue = True
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "LoadDataFromGridToDataTable", ex.Message, 0, "")
                blnRtnValue = False
            Finally
                LoadDataFromGridToDataTable = blnRtnValue
            End Try

        End Function

        ''' <summary>
        ''' Builds a report from objDataTable and either shows it in the viewer window or loads it
        ''' and opens the export dialog, depending on iReportViewerShowType; the two constructions
        ''' differ only in two swapped boolean arguments. The result is True only when report
        ''' creation and viewer load succeed and, on the export path, the export dialog also returns
        ''' True. A Nothing table is logged and returns False.
        ''' </summary>
        Public Function ShowReportViewerByDataTable(ByVal objDataTable As DataTable, ByVal iReportViewerShowType As SharedDefinitions.ReportViewAction, ByVal strReportName As String, ByVal strReportSource As String, Optional ByVal strReportDescription As String = "") As Boolean
            ' 
            ' Purpose: To generate and display the report results.
            ' Inputs:  objDataTable - Holds the reporti results.
            ' Returns: none
            '
            Dim objReportViewReportManager As Pelvera.ReportViewer.Manager.Main = Nothing
            Dim blnReturnValue As Boolean = False

            Try
                If objDataTable Is Nothing Then
                    WriteToLog(MODULE_NAME, "ShowReportViewerByDataTable", "DataTable object can not be nothing", 0, "")
                    Exit Function
                End If

                Cursor.Current = Cursors.WaitCursor

                If iReportViewerShowType = SharedDefinitions.ReportViewAction.ShowReportViewWindow Then
                    objReportViewReportManager = New Pelvera.ReportViewer.Manager.Main("Active Directory Change Tracker", "2.3", "ADChangeTracker", Product.CurrentPath(""), Product.CurrentPath("ADChangeTrackerErrorLog.Log"), Product.IsEvalVersion, Product.LicenseDisplayName, 100, True, False, True, False)
                Else
                    objReportViewReportManager = New Pelvera.ReportViewer.Manager.Main("Active Directory Change Tracker", "2.3", "ADChangeTracker", Product.CurrentPath(""), Product.CurrentPath("ADChangeTrackerErrorLog.Log"), Product.IsEvalVersion, Product.LicenseDisplayName, 100, False, True, True, False)
                End If


                ' reformat the report name. ':','/','='  cannot be taken as file/folder name. so replace those characters

                strReportName = strReportName.Replace(":", "-")
                strReportName = strReportName.Replace("/", "-")
                strReportName = strReportName.Replace("=", "-")


                ' After the replacements above, a name such as "Changes: A/B=1" arrives here as
                ' "Changes- A-B-1".
                objReportViewReportManager.AddReportHeader("Report Name", strReportName)
                objReportViewReportManager.AddReportHeader("Source", strReportSource)

                If Not String.IsNullOrEmpty(strReportDescription) Then
                    objReportViewReportManager.AddReportHeader("Description", strReportDescription)
                End If

                ' Export page defaults: an 8.5 by 11 page with 0.25 margins on all four sides.
                objReportViewReportManager.SetExportPageSetupSettings(True, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)

                If objReportViewReportManager.CreateReportUsingDataTable(objDataTable) = True Then
                    If iReportViewerShowType = SharedDefinitions.ReportViewAction.ShowReportViewWindow Then
                        If objReportViewReportManager.LoadReportViewer = True Then
                            blnReturnValue = True
                        End If
                    Else
                        If objReportViewReportManager.LoadReportViewer = True Then
                            If objReportViewReportManager.ShowExportDialog = True Then
                                blnReturnValue = True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "ShowReportViewerByDataTable", ex.Message, 0, "")
                blnReturnValue = False
            Finally
                ShowReportViewerByDataTable = blnReturnValue
            End Try

        End Function

        ''' <summary>
        ''' Reads the stored SMTP server and from address, then, in interactive mode only, opens the
        ''' mailer dialog for ReportDataTable with report name and source headers. After a
        ''' successful send, any change the user made to server or from address, compared ignoring
        ''' case, is written back to the server settings XML so the dialog's values become the
        ''' stored defaults. A failed delivery is logged with the address. In non-interactive mode
        ''' nothing is sent.
        ''' </summary>
        Public Function ShowEmailDialog(ByVal ReportName As String, ByVal ServerName As String, ByVal ReportDataTable As DataTable, ByVal IsInteractiveMode As Boolean) As Boolean
            ' 
            ' Purpose: To show the email dialog form filled with the necessary
            '          attachment, body, to address and other settings.
            ' Inputs:  ReportName - Name of the report.
            '          ServerName - Name of the server connected currently.
            '          ReportDataTable - The report result table object.
            '          IsInteractiveMode - If True shows the user interaction
            '           email form.
            ' Returns: none
            '
            Dim EMailDialog As Pelvera.DirectoryServices.Mailer
            Dim eStatus As Pelvera.DirectoryServices.EMailStaus
            Dim strSMTPServer = ""
            Dim strToAddress = ""

            Try
                ' strToAddress receives the stored from address, which seeds the dialog and is
                ' compared against its result afterwards.
                If GetSMTPServerSettingsFromXML(strSMTPServer, strToAddress) = True Then
                    If String.IsNullOrEmpty(strToAddress) Then
                        ' With settings present but no from address, the current user's directory
                        ' common name is used; without settings both values stay empty.
                        strToAddress = GetUserNameFromCurrentUser(Environment.UserName)
                    End If

                End If
                If IsInteractiveMode = True Then
                    EMailDialog = New Pelvera.DirectoryServices.Mailer("Active Directory Change Tracker", "ADChangeTracker", "2.3", ReportName, System.IO.Path.Combine(Product.CurrentPath(""), "Export"), Product.CurrentPath("ADChangeTrackerErrorLog.Log"), Product.IsEvalVersion, 100, strSMTPServer, strToAddress)
                    EMailDialog.AddReportHeader("Report Name", ReportName)
                    EMailDialog.AddReportHeader("Source", ServerName)


                    ' reformat the report name. ':','/','='  cannot be taken as file/folder name. so replace those characters

                    ReportName = ReportName.Replace(":", "-")
                    ReportName = ReportName.Replace("/", "-")
                    ReportName = ReportName.Replace("=", "-")

                    eStatus = EMailDialog.ShowEmailDialog(ReportDataTable)
                    If eStatus = Pelvera.DirectoryServices.EMailStaus.MailDeliveryFailed Then
                        WriteToLog(MODULE_NAME, "ShowEmailDialog", "Error occured while sending mail" & IIf(String.IsNullOrEmpty(strToAddress), ".", " to " & strToAddress & "."), 0, "")

                    ElseIf eStatus = Pelvera.DirectoryServices.EMailStaus.MailDeliveredSuccessfully Then
                        ' A difference in either value triggers a rewrite of both.
                        If String.Compare(EMailDialog.SMTPServerName, strSMTPServer, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 OrElse _
                            String.Compare(EMailDialog.FromAddress, strToAddress, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                            With EMailDialog
                                SettingsXmlWriter.WriteSMTPServerSettingstoXML(.SMTPServerName, .FromAddress)
                            End With
                        End If

                    End If

                End If
                ReportDataTable = Nothing
                If Not EMailDialog Is Nothing Then
                    EMailDialog = Nothing
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "ShowEmailDialog", ex.Message, 0, "")
            End Try

        End Function

        Private Function GetUserNameFromCurrentUser(ByVal strCurrentUserLogonName As String) As String

            Dim objEntry As System.DirectoryServices.DirectoryEntry
            Dim objsearcher As System.DirectoryServices.DirectorySearcher
            Dim objresult As System.DirectoryServices.SearchResult
            Dim objresultCol As System.DirectoryServices.SearchResultCollection
            Dim strCommonName As String = String.Empty
            Dim strPath As String = String.Empty
            Dim strDNSRoot As String = String.Empty

            Try
                objEntry = Nothing
                objsearcher = Nothing

                ' Empty credentials make OpenDirectoryEntryObject use the process identity.
                If OpenDirectoryEntryObject("LDAP://RootDSE", "", "", System.DirectoryServices.AuthenticationTypes.Secure, objEntry) Then
                    strDNSRoot = objEntry.Properties("defaultNamingContext")(0).ToString

                    ' If the naming context is empty strPath stays empty, and the second open
                    ' returns False.
                    If Not String.IsNullOrEmpty(strDNSRoot) Then
                        strPath = "LDAP://" & strDNSRoot
                        objEntry.Close()
                        objEntry = Nothing
                    End If

                    If OpenDirectoryEntryObject(strPath, "", "", System.DirectoryServices.AuthenticationTypes.Secure, objEntry) = True Then
                        If OpenDirectorySearcher(objEntry, DirectoryServices.SearchScope.Subtree, New String() {"cn", "sAMAccountName"}, "(&(ObjectCategory=person)(objectclass=user)(sAMAccountName=" & strCurrentUserLogonName & "))", objsearcher) Then
                            objresultCol = objsearcher.FindAll()
                            If objresultCol.Count > 0 Then
                                For Each objresult In objresultCol
                                    strCommonName = objresult.Properties("cn")(0).ToString
                                Next
                            End If
                        End If
                    End If

                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "CurrentlyLoggedonUserName", ex.Message, 0, "")
                strCommonName = String.Empty
            Finally
                GetUserNameFromCurrentUser = strCommonName
            End Try


        End Function

        ''' <summary>
        ''' Only configures the searcher; the caller runs FindAll. A non-zero PageSize of 1000 turns
        ''' on paged results so a search can return more entries than one server page, and each page
        ''' is limited to 10 seconds on the server. Properties are added only when an array is
        ''' given, and False comes back only if construction or a setting raises.
        ''' </summary>
        Public Function OpenDirectorySearcher(ByVal objDirectoryEntry As System.DirectoryServices.DirectoryEntry, ByVal SearchScopeMode As System.DirectoryServices.SearchScope, ByVal PropertiesToLoad() As String, ByVal FilterString As String, ByRef objDirectorySearcher As System.DirectoryServices.DirectorySearcher) As Boolean
            Dim blnReturnValue As Boolean
            Try
                objDirectorySearcher = New System.DirectoryServices.DirectorySearcher(objDirectoryEntry)

                With objDirectorySearcher
                    .SearchScope = SearchScopeMode
                    If PropertiesToLoad IsNot Nothing Then
                        .PropertiesToLoad.AddRange(PropertiesToLoad)
                    End If
                    .PageSize = 1000
                    .Filter = FilterString
                    .ServerPageTimeLimit = TimeSpan.FromSeconds(10)
                End With

                blnReturnValue = True
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "OpenDirectorySearcher", Err.Description, 0, "")
                blnReturnValue = False
            End Try

            Return blnReturnValue
        End Function

        ''' <summary>
        ''' Creates a DirectoryEntry for ADsPath; an empty or Nothing path returns False. With no
        ''' user name the process identity is used and AuthenticationMode is ignored; otherwise
        ''' credentials and mode are passed. DirectoryEntry binds lazily, so True means the object
        ''' was constructed, not that the server accepted the credentials; ISServerAccessible reads
        ''' NativeObject to force the bind.
        ''' </summary>
        Public Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As System.DirectoryServices.AuthenticationTypes, ByRef objDirectoryEntry As System.DirectoryServices.DirectoryEntry) As Boolean
            ' 
            ' Purpose: Opens the directory entry of the specified path.
            ' Inputs:  ADsPath           - Path of a object which is to be open.
            '          strUserName       - User credential
            '          strPassword       - Password which is related to the user name.
            ' Outputs: True/False        - Value indicates success/failure
            '          objDirectoryEntry - ByRef
            ' 
            Try

                If Not String.IsNullOrEmpty(ADsPath) Then
                    ' In VB a Nothing string equals "", so Nothing also selects the process
                    ' identity.
                    If strUserName = "" Then
                        objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath)
                    Else
                        objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)
                    End If
                Else
                    ' Invalid object path
                    Return False
                End If

                Return True

            Catch ex As Exception
                WriteToLog("mFunctions", "OpenDirectoryEntryObject " & " Binding to the object path '" & ADsPath & "' using credential '" & strUserName & "'", Err.Description, 0, "")
                Return False
            End Try
        End Function




        ''' <summary>
        ''' Returns the search templates read from the templates XML. If the file is missing, the
        ''' empty table shaped by SetReportHeader is returned; if the file exists but lacks the
        ''' table or it has no rows, Nothing is returned, as it is after a logged exception.
        ''' GetSearchTemplateDetails therefore checks both Nothing and Rows.Count.
        ''' </summary>
        Public Function GetSearchTemplatesFromXML() As Data.DataTable
            ' 
            Dim objdt As New DataTable("tblSearchSettings")
            Dim objrow As DataRow
            Dim objds As New DataSet
            Dim strSettingsFilePath As String

            objrow = Nothing

            Try
                Dim strConfigFile As String
                strConfigFile = "SearchTemplates.xml"
                strSettingsFilePath = Product.ApplicationSettingsPath(strConfigFile)
                SetReportHeader("Search Templates", objdt)
                If IO.File.Exists(strSettingsFilePath) = True Then
                    objds.ReadXml(strSettingsFilePath)
                    objdt = objds.Tables("tblSearchSettings")
                    If Not objdt Is Nothing Then
                        If objdt.Rows.Count <= 0 Then
                            objdt = Nothing
                        End If
                    End If
                End If


            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetSearchTemplatesFromXML", ex.Message, 0, "")
                objdt = Nothing
            Finally
                ' The return value is assigned before Dispose runs on the same table.
                GetSearchTemplatesFromXML = objdt
                If Not objdt Is Nothing Then
                    objdt.Dispose()
                    objds.Dispose()
                End If
                objrow = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Builds one SQL condition for a text field. Only field type codes 130 and 200 to 203
        ''' produce a condition; other codes, or a blank search value, return an empty string. For
        ''' "like" and "not like", * and ? become % and _. Operator matching is case-sensitive, so
        ''' "Like" falls to the Else branch and keeps the value unchanged. Example: field "[Name]",
        ''' "starts with", value "adm" gives [Name] like followed by Quotes("adm%"); "ends with"
        ''' uses Quotes("%adm").
        ''' </summary>
        Public Function PrepareFilterCondition(ByVal strFieldName As String, ByVal iFieldType As Short, ByVal strOperator As String, ByVal strSearchCondition As String) As String
            ' 
            ' Purpose: Returns a filter condition for the specified field.
            '          condition value is enclosed in the single quotes.
            ' Inputs:  strFieldName      - Name of the field
            '          iFieldType        - Type of the field (Text,Number..)
            '             strOperator       - Search operator
            '             strSearchCondition- Search condition to be included into the filter condition
            ' Returns: Valid search condition
            ' 
            Dim strFilterCondition As String = String.Empty
            Dim strTempTimeCondition As String

            PrepareFilterCondition = String.Empty
            If Len(Trim(strSearchCondition)) <> 0 Then
                Select Case iFieldType
                    Case 130, 200, 201, 202, 203
                        Select Case strOperator
                            Case "like", "not like"
                                strTempTimeCondition = Replace(strSearchCondition, "*", "%")
                                strTempTimeCondition = Replace(strTempTimeCondition, "?", "_")
                                strFilterCondition = strFieldName & Space(1) & strOperator & Quotes(strTempTimeCondition)
                            Case "starts with"
                                strTempTimeCondition = strSearchCondition & "%"
                                strFilterCondition = strFieldName & " like " & Quotes(strTempTimeCondition)
                            Case "does not start with"
                                strTempTimeCondition = strSearchCondition & "%"
                                strFilterCondition = strFieldName & " not like " & Quotes(strTempTimeCondition)
                            Case "ends with"
                                strFilterCondition = strFieldName & " like " & Quotes("%" & strSearchCondition)
                            Case "does not end with"
                                strFilterCondition = strFieldName & " not like " & Quotes("%" & strSearchCondition)
                            Case Else
                                strFilterCondition = strFieldName & Space(1) & strOperator & Quotes(strSearchCondition)
                        End Select
                End Select
                PrepareFilterCondition = strFilterCondition
            End If
        End Function
        ''' <summary>
        ''' Fills objTreeView with report history: one node per host from the history table,
        ''' labelled "Domain(Host)" and tagged with the domain, holding the time-bucket folders from
        ''' GetOutlookFormatQueries, each with one clock node per report timestamp. Empty folders
        ''' are removed and a host left with none gets a placeholder. When iFromWhere is 1 and
        ''' IsADChangeReport is False, a timestamp is shown only if ISAnyChangeDataForthisTimeStamp
        ''' finds data. Existing nodes are not cleared, and On Error Resume Next skips failing steps
        ''' silently.
        ''' </summary>
        Public Sub AddHistoryInstanceToTreeViewEX(ByRef objTreeView As TreeView, ByVal iFromWhere As Integer, Optional ByVal IsADChangeReport As Boolean = False)
            On Error Resume Next
            Dim OutlookFormatQueries As Dictionary(Of String, String)
            Dim OutlookFormatQueriesOrdered As Dictionary(Of String, String)
            Dim objdr As SqlClient.SqlDataReader = Nothing
            Dim objcn As SqlClient.SqlConnection = Nothing
            OutlookFormatQueries = Nothing
            OutlookFormatQueriesOrdered = New Dictionary(Of String, String)

            Dim strTab As String = "ADCT_TS"
            Dim TreeNode1, ChildTreeNode As TreeNode
            Dim DomainKeyValue, item As KeyValuePair(Of String, String)

            If OpenSQLConnection(SQLDBName, objcn, "", "") = True Then
                ' GROUP BY yields one row per host and domain pair.
                objdr = OpenDataReaderWithQuery("SELECT [Domain Name],[Host Name] FROM [" & strTab & "] GROUP BY [Host Name],[Domain Name]", objcn, "")
                If Not objdr Is Nothing AndAlso objdr.HasRows = True Then
                    OutlookFormatQueries = New Dictionary(Of String, String)
                    Do While objdr.Read
                        If Not String.IsNullOrEmpty(objdr("Host Name").ToString()) Then
                            ' Dictionary.Add raises on a repeated host; under Resume Next that row
                            ' is skipped, so a host seen with two domains keeps the first.
                            OutlookFormatQueries.Add(objdr("Host Name").ToString(), objdr("Domain Name").ToString())
                        End If
                    Loop
                    objdr.Close()
                    objdr = Nothing
                End If

                If OutlookFormatQueries IsNot Nothing AndAlso OutlookFormatQueries.Count > 0 Then
                    For Each DomainKeyValue In OutlookFormatQueries

                        TreeNode1 = objTreeView.Nodes.Add(DomainKeyValue.Key, DomainKeyValue.Value & "(" & DomainKeyValue.Key & ")", "domain", "domain")
                        TreeNode1.Tag = DomainKeyValue.Value

                        ' Folder nodes are created in the order this dictionary enumerates its
                        ' buckets.
                        OutlookFormatQueriesOrdered = GetOutlookFormatQueries(DomainKeyValue.Key, strTab)

                        For Each item In OutlookFormatQueriesOrdered
                            ChildTreeNode = TreeNode1.Nodes.Add(DomainKeyValue.Key, item.Key, "SchFolder", "SchFolder")
                            ChildTreeNode.Tag = DomainKeyValue.Value
                            objdr = OpenDataReaderWithQuery(item.Value, objcn, "AddHistoryInstanceToTreeViewEX")

                            If Not objdr Is Nothing AndAlso objdr.HasRows = True Then
                                Do While objdr.Read
                                    If Not String.IsNullOrEmpty(objdr("Report Generated Date").ToString) Then
                                        ' Every timestamp is added when iFromWhere is not 1 or the
                                        ' report is an AD change report; otherwise
                                        ' ISAnyChangeDataForthisTimeStamp filters it and, being
                                        ' reached only in that branch, always receives
                                        ' IsADChangeReport False.
                                        If iFromWhere = 1 Then
                                            If IsADChangeReport = True Then
                                                ChildTreeNode.Nodes.Add(objdr("Report Generated Date").ToString, objdr("Report Generated Date").ToString, "clock", "clock")
                                            ElseIf ISAnyChangeDataForthisTimeStamp(DomainKeyValue.Value, CDate(objdr("Report Generated Date")).ToString("s"), IsADChangeReport) = True Then
                                                ChildTreeNode.Nodes.Add(objdr("Report Generated Date").ToString, objdr("Report Generated Date").ToString, "clock", "clock")
                                            End If
                                        Else
                                            ChildTreeNode.Nodes.Add(objdr("Report Generated Date").ToString, objdr("Report Generated Date").ToString, "clock", "clock")
                                        End If
                                    End If
                                Loop

                                objdr.Close()
                                objdr = Nothing
                            End If

                            ' A folder with no surviving timestamps is removed so only populated
                            ' buckets show.
                            If ChildTreeNode.Nodes.Count <= 0 Then
                                ChildTreeNode.Remove()
                            End If

                        Next
                        If TreeNode1.Nodes.Count <= 0 Then
                            TreeNode1.Nodes.Add("nodata", "No history instance available", "nodata", "nodata")
                        End If
                    Next
                Else
                    objTreeView.Nodes.Add("hodata", "No history instances available to view", "nodata", "nodata")
                End If

                CloseSQLCOnnection(objcn)
            End If

            ' Selecting and expanding the first node opens the tree on it.
            If objTreeView.Nodes.Count > 0 Then
                objTreeView.SelectedNode = objTreeView.Nodes(0)
                objTreeView.Nodes(0).Expand()
            End If

        End Sub
        ''' <summary>
        ''' Builds five timestamp queries for one host, keyed by bucket name, with bounds taken from
        ''' Today at local midnight. The ranges do not overlap: Today is from midnight on, Yesterday
        ''' the day before, Last Week from 7 days back up to yesterday's start, Last Month from 30
        ''' days back up to 7 days back, and Older everything earlier. Example: a report three and a
        ''' half days before today's midnight falls in Last Week, being at or after Today-7 and
        ''' before Today-1.
        ''' </summary>
        Public Function GetOutlookFormatQueries(ByVal strHostName As String, ByVal strTableName As String) As Dictionary(Of String, String)
            Try
                Dim mOutlookFormatQueries As Dictionary(Of String, String)
                mOutlookFormatQueries = New Dictionary(Of String, String)

                ' Host name goes through Quotes and both date bounds use the sortable "s" pattern.
                mOutlookFormatQueries.Add("Today", "SELECT [Report Generated Date] FROM [" & strTableName & "] WHERE [Host Name]=" & Quotes(strHostName) _
                                          & " AND [Report Generated Date]>=" & Quotes(Today.ToString("s")) _
                                          & " ORDER BY 1 ASC")

                mOutlookFormatQueries.Add("Yesterday", "SELECT [Report Generated Date] FROM [" & strTableName & "] WHERE [Host Name]=" & Quotes(strHostName) _
                                          & " AND [Report Generated Date]>=" & Quotes(Today.AddDays(-1).ToString("s")) _
                                          & " AND [Report Generated Date]<" & Quotes(Today.ToString("s")) _
                                          & " ORDER BY 1 ASC")

                mOutlookFormatQueries.Add("Last Week", "SELECT [Report Generated Date] FROM [" & strTableName & "] WHERE [Host Name]=" & Quotes(strHostName) _
                                          & " AND [Report Generated Date]>=" & Quotes(Today.AddDays(-7).ToString("s")) _
                                          & " AND [Report Generated Date]<" & Quotes(Today.AddDays(-1).ToString("s")) _
                                          & " ORDER BY 1 ASC")


                mOutlookFormatQueries.Add("Last Month", "SELECT [Report Generated Date] FROM [" & strTableName & "] WHERE [Host Name]=" & Quotes(strHostName) _
                                          & " AND [Report Generated Date]>=" & Quotes(Today.AddDays(-30).ToString("s")) _
                                          & " AND [Report Generated Date]<" & Quotes(Today.AddDays(-7).ToString("s")) _
                                          & " ORDER BY 1 ASC")

                mOutlookFormatQueries.Add("Older", "SELECT [Report Generated Date] FROM [" & strTableName & "] WHERE [Host Name]=" & Quotes(strHostName) _
                                          & " AND [Report Generated Date]<" & Quotes(Today.AddDays(-30).ToString("s")) _
                                          & " ORDER BY 1 ASC")

                Return mOutlookFormatQueries

            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetOutlookFormatQueries", ex.Message, 0, "")
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Checks whether a per-domain detail table has any row within one second of strTimeStamp.
        ''' The table name is the domain followed by one of two suffixes chosen by IsADChangeReport.
        ''' The window runs from the timestamp up to one second later, exclusive, which covers the
        ''' fractional seconds dropped by the "s" format. A connection is opened and closed per
        ''' call; no rows, a failed open or a logged exception give False.
        ''' </summary>
        Private Function ISAnyChangeDataForthisTimeStamp(ByVal DomainName As String, ByVal strTimeStamp As String, ByVal IsADChangeReport As Boolean) As Boolean
            Dim objdr As SqlClient.SqlDataReader
            Dim objcn As SqlClient.SqlConnection
            Dim strTab As String
            Dim strSubtableName As String
            Dim strCondition As String
            Dim strQuery As String

            Try
                strTab = ""
                strSubtableName = ""
                strCondition = ""
                strQuery = ""
                objcn = Nothing
                objdr = Nothing

                If IsADChangeReport = True Then
                    strSubtableName = DomainName & "-ADCT_TS_D"
                Else
                    strSubtableName = DomainName & "-ADCT_GPOCH_D"
                End If

                strQuery = "SELECT * "

                strCondition = "WHERE [ReportGenerated Date] >=" & Quotes(strTimeStamp) & " AND [ReportGenerated Date] < DATEADD(second,1," & Quotes(strTimeStamp) & ")"

                strTab = strQuery & " FROM [" & strSubtableName & "] " & strCondition

                If OpenSQLConnection(SQLDBName, objcn, "", "") = True Then
                    objdr = OpenDataReaderWithQuery(strTab, objcn, "FillGridOneByOne")

                    If Not objdr Is Nothing Then
                        If objdr.HasRows = True Then
                            CloseSQLCOnnection(objcn)
                            Return True
                        End If
                    End If
                    CloseSQLCOnnection(objcn)
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "ISAnyChangeDataForthisTimeStamp", ex.Message, 0, "")
            End Try
        End Function

        ''' <summary>
        ''' Fills objSettings from the search template whose Report Name matches. A new ReportFilter
        ''' is created only when at least one row matches, so with no match the caller's object is
        ''' left as it was; with several matches the last row's values remain. A DBNull in a column
        ''' that cannot be assigned to its property raises, and the Catch leaves a partly filled
        ''' object.
        ''' </summary>
        Public Sub GetSearchTemplateDetails(ByVal StrSearchTemplateName As String, ByRef objSettings As ReportFilter)
            ' 
            ' Purpose: Loads the settings of the specified search template.
            ' 

            Try
                Dim objdt As DataTable = Nothing
                Dim objrowarray() As DataRow = Nothing
                Dim objrow As DataRow
                objdt = GetSearchTemplatesFromXML()
                If Not objdt Is Nothing Then
                    If objdt.Rows.Count > 0 Then
                        objrowarray = objdt.Select("[Report Name]=" & Quotes(StrSearchTemplateName))
                        If Not objrowarray Is Nothing Then
                            If objrowarray.Length > 0 Then
                                objSettings = New ReportFilter
                                For Each objrow In objrowarray
                                    With objSettings
                                        .StartDate = objrow.Item("From Date")
                                        .ToDate = objrow.Item("To Date")
                                        .ChangeType = objrow.Item("Change Type")
                                        .ShowOnly = objrow.Item("Show Only")
                                        .FilterFields = objrow.Item("Filter Field")
                                        .FilterOperator = objrow.Item("Filter Operator")
                                        .FilterValue = objrow.Item("Filter Value")
                                        .DomainNames = objrow.Item("Domain Names")
                                        .ReportName = objrow.Item("Report Name")
                                        .ReportDescription = objrow.Item("Report Description")
                                    End With
                                Next
                            End If
                            objrowarray = Nothing
                        End If
                        ' Clears the rows of the table returned by GetSearchTemplatesFromXML once
                        ' the values are copied.
                        objdt.Clear()
                        objdt = Nothing
                    End If
                End If

            Catch e As Exception
                WriteToLog(MODULE_NAME, "GetSearchTemplateDetails", e.Message, 0, "")
            End Try
        End Sub
        ''' <summary>
        ''' Appends one profile description row to the profile description XML and rewrites the
        ''' file. All tables of an existing file are loaded and written back, so other tables in it
        ''' are kept. No check is made for an existing row, so saving the same profile twice leaves
        ''' two rows. Returns True after WriteXml succeeds; any exception is logged and gives False.
        ''' </summary>
        Public Function SaveProfileDescriptionSettings(ByVal strProfileName As String, ByVal strDescription As String) As Boolean
            Dim objrow As DataRow = Nothing
            Dim tDataSet As DataSet = New DataSet
            Dim tDataTable As DataTable = New DataTable("tblProfileDescription")
            Dim blnModified As Boolean = False
            Dim strSettingsFilePath As String = ""

            Try
                ' The path is empty at this point, so it always resolves to the profile
                ' description file.
                If String.IsNullOrEmpty(strSettingsFilePath) Then
                    Dim strConfigFile As String
                    strConfigFile = "ProfileDescription.XML"
                    strSettingsFilePath = Product.ApplicationSettingsPath(strConfigFile)

                End If
                tDataTable.Columns.Clear()
                tDataTable.Columns.Add("Profile Name", Type.GetType("System.String"))
                tDataTable.Columns.Add("Description", Type.GetType("System.String"))

                If System.IO.File.Exists(strSettingsFilePath) = True Then
                    tDataSet.ReadXml(strSettingsFilePath)
                    If tDataSet.Tables.Contains("tblProfileDescription") = True Then
                        ' A table read from the file has columns inferred from its XML; the schema
                        ' built above is used only when the file lacks the table.
                        tDataTable = tDataSet.Tables("tblProfileDescription")
                    Else
                        tDataSet.Tables.Add(tDataTable)
                    End If
                Else
                    tDataSet.Tables.Add(tDataTable)
                End If

                objrow = tDataTable.NewRow()
                objrow.Item("Profile Name") = strProfileName
                objrow.Item("Description") = strDescription
                tDataTable.Rows.Add(objrow)
                objrow = Nothing

                tDataSet.AcceptChanges()
                tDataSet.WriteXml(strSettingsFilePath)
                blnModified = True
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "SaveProfileDescriptionSettings", ex.Message, 0, "")
                blnModified = False
            Finally
                SaveProfileDescriptionSettings = blnModified
            End Try
        End Function
        ''' <summary>
        ''' Shows help only when the compiled help file exists in the startup folder; Help.ShowHelp
        ''' is given strhelpLocation, not the checked path, with strKeyWord as the keyword argument.
        ''' ParentObject must be a Control, otherwise the CType cast raises and the error is shown
        ''' and logged.
        ''' </summary>
        Public Sub LaunchHelpFile(ByRef ParentObject As Object, ByRef strhelpLocation As String, Optional strKeyWord As String = "")
            Try

                If System.IO.File.Exists(Application.StartupPath + "/ADChangeTracker.chm") Then

                    Help.ShowHelp(CType(ParentObject, Control), strhelpLocation, strKeyWord)

                Else
                    MessageBox.Show("Unable to show help contents as help document() 'ADChangeTracker.chm' is not found in '" & Application.StartupPath & "'.", "Active Directory Change Tracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Catch ex As Exception
                MessageBox.Show("The following error occurred while  launching help file: " & vbCrLf & ex.Message, "Active Directory Change Tracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteToLog(MODULE_NAME, "LaunchHelpFile", ex.Message, 0, "")
            End Try
        End Sub
        ''' <summary>
        ''' Turns the domain grid back into rows of ServerSettingsTable, creating a table named
        ''' tblDomainList when none is given and shaping it only if it has no columns. Cells are
        ''' read by the fixed index layout from TransferDomainSettings. Rows are appended, and
        ''' Password, Connection Status and Connection Option are not written. In profile storage
        ''' mode each row with a password replaces the stored Windows credential for its user.
        ''' </summary>
        Public Sub FillDomainGridDetailsToTable(ByVal DomainGrid As DataGridView, ByRef ServerSettingsTable As DataTable, ByVal IsProfileStorageMode As Boolean)
            Dim i As Int32
            Dim odr As DataRow
            Try
                If ServerSettingsTable Is Nothing Then
                    ServerSettingsTable = New DataTable("tblDomainList")
                End If
                If ServerSettingsTable.Columns.Count < 1 Then
                    SetReportHeader("Domain Settings", ServerSettingsTable)
                End If
                ' Get hidden values of tracking scope from tag property and username/password from corresponding columns
                With DomainGrid
                    If .RowCount > 0 Then
                        For i = 0 To .RowCount - 1
                            odr = ServerSettingsTable.NewRow

                            odr.Item("Domain Name") = Nvl(.Rows(i).Cells(0).Value, "")
                            odr.Item("Domain COntroller Name") = Nvl(.Rows(i).Cells(1).Value, "")
                            ' Scope text "Entire Domain" in any case stores an empty string; any
                            ' other text, such as "Specific OU(s)", stores the OU list kept in the
                            ' cell Tag.
                            If String.Compare(Nvl(.Rows(i).Cells(2).Value, ""), "Entire Domain", True) = 0 Then
                                odr.Item("Tracking Scope") = ""
                            Else
                                odr.Item("Tracking Scope") = Nvl(.Rows(i).Cells(2).Tag, "")
                            End If
                            odr.Item("User Name") = Nvl(.Rows(i).Cells(3).Value, "")
                            ' The test uses the displayed Value, which is the mask for rows loaded
                            ' from XML, while the password saved comes from the Tag. An existing
                            ' stored credential is deleted before AddProfile, and each successful
                            ' add records an empty description row.
                            If IsProfileStorageMode = True AndAlso Not String.IsNullOrEmpty(.Rows(i).Cells(4).Value) Then
                                If Pelvera.Windows.Management.StoredCredential.Exists(.Rows(i).Cells(3).Value, Pelvera.Windows.Management.StoredCredentialType.Windows) = True Then
                                    Pelvera.Windows.Management.StoredCredential.Delete(.Rows(i).Cells(3).Value, Pelvera.Windows.Management.StoredCredentialType.Windows)
                                End If
                                If AddProfile(.Rows(i).Cells(3).Value, .Rows(i).Cells(4).Tag) = True Then
                                    SaveProfileDescriptionSettings(.Rows(i).Cells(3).Value, "")
                                Else
                                    WriteToLog(MODULE_NAME, "WriteDomainServerSettingstoXML", "Unable to add new profile", 0, "")
                                End If
                            End If
                            ' Hidden columns go straight into typed columns; a value that cannot
                            ' convert to Int32, Boolean or DateTime raises, and the Catch stops
                            ' the remaining rows.
                            odr.Item("DC Input Option") = .Rows(i).Cells(6).Value
                            odr.Item("Is Credential Stored") = .Rows(i).Cells(7).Value
                            odr.Item("Created Date") = .Rows(i).Cells(8).Value
                            odr.Item("Modified Date") = .Rows(i).Cells(9).Value
                            odr.Item("GPO Tracking") = .Rows(i).Cells(10).Value
                            odr.Item("Event Log Collection") = .Rows(i).Cells(11).Value
                            ServerSettingsTable.Rows.Add(odr)
                            odr = Nothing
                        Next
                    End If
                End With
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "FillDomainGridDetailsToTable", ex.Message, 0, "")
            End Try
        End Sub
        ''' <summary>
        ''' Records which user authenticated to a DC, keyed by the upper-cased DC name so
        ''' IsConnectedDC finds it regardless of case; a later call for the same DC overwrites the
        ''' user. Example: "dc1.corp" is stored as "DC1.CORP". The shared dictionary is created on
        ''' first use.
        ''' </summary>
        Public Sub UpdateAuthenticatedDCs(ByVal DCName As String, ByVal Username As String)
            If SharedDefinitions.StringLookup Is Nothing Then
                SharedDefinitions.StringLookup = New Dictionary(Of String, String)()
            End If

            If SharedDefinitions.StringLookup.ContainsKey(DCName.ToUpper()) Then
                SharedDefinitions.StringLookup(DCName.ToUpper()) = Username
            Else
                SharedDefinitions.StringLookup.Add(DCName.ToUpper(), Username)
            End If
        End Sub

        ''' <summary>
        ''' Checks only whether the listener service named in the call is installed; nothing is
        ''' installed here. Returns True when it exists; otherwise an alert form is shown modally
        ''' and the function ends without a value, returning False, as it does after a logged
        ''' exception.
        ''' </summary>
        Public Function CheckForServiceAndInstall() As Boolean
            Try
                If Pelvera.ADChangeTracker.Utility.Equipments.WindowsService.IsExists("ADCT Listener Service") = False Then
                    Dim frmserviceerror = New AlertForm("The service - 'ADCT Listener Service' is not installed in your " & Chr(13) & Chr(10) & " machine." & vbNewLine, 2)
                    frmserviceerror.ShowDialog()

                Else
                    Return True
                End If
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "CheckForServiceAndInstall", ex.Message, 0, "")
            End Try
        End Function


        ''' <summary>
        ''' Event-template counterpart of GetSearchTemplateDetails: a new ReportCriteria is created
        ''' only when a row's Report Name matches, the last match wins, and the source table's rows
        ''' are cleared afterwards. Its log entries carry the label "GetSearchTemplateDetails".
        ''' </summary>
        Public Sub GetSearchEventsTemplateDetails(ByVal StrSearchTemplateName As String, ByRef objEveSettings As ReportCriteria)
            Try
                Dim objdt As DataTable = Nothing
                Dim objrowarray() As DataRow = Nothing
                Dim objrow As DataRow
                objdt = GetSearchEventsTemplatesFromXML()
                If Not objdt Is Nothing Then
                    If objdt.Rows.Count > 0 Then
                        objrowarray = objdt.Select("[Report Name]=" & Quotes(StrSearchTemplateName))
                        If Not objrowarray Is Nothing Then
                            If objrowarray.Length > 0 Then
                                objEveSettings = New ReportCriteria
                                For Each objrow In objrowarray
                                    With objEveSettings
                                        .StartDate = objrow.Item("From Date")
                                        .ToDate = objrow.Item("To Date")
                                        .EventIDs = objrow.Item("Event IDs")
                                        .DomainNames = objrow.Item("Domain Names")
                                        .ReportName = objrow.Item("Report Name")
                                    End With
                                Next
                            End If
                            objrowarray = Nothing
                        End If
                        objdt.Clear()
                        objdt = Nothing
                    End If
                End If

            Catch e As Exception
                WriteToLog(MODULE_NAME, "GetSearchTemplateDetails", e.Message, 0, "")
            End Try
        End Sub

        ''' <summary>
        ''' Same contract as GetSearchTemplatesFromXML for the event templates file: the empty
        ''' shaped table when the file is missing, Nothing when the table is absent or empty or an
        ''' exception is logged.
        ''' </summary>
        Public Function GetSearchEventsTemplatesFromXML() As Data.DataTable
            ' 
            Dim objdt As New DataTable("tblSearchEventsSettings")
            Dim objrow As DataRow
            Dim objds As New DataSet
            Dim strSettingsFilePath As String

            objrow = Nothing

            Try
                Dim strConfigFile As String
                strConfigFile = "SearchEventsTemplates.xml"
                strSettingsFilePath = Product.ApplicationSettingsPath(strConfigFile)
                SetReportHeader("Search Events Templates", objdt)
                If IO.File.Exists(strSettingsFilePath) = True Then
                    objds.ReadXml(strSettingsFilePath)
                    objdt = objds.Tables("tblSearchEventsSettings")
                    If Not objdt Is Nothing Then
                        If objdt.Rows.Count <= 0 Then
                            objdt = Nothing
                        End If
                    End If
                End If

            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetSearchTemplatesFromXML", ex.Message, 0, "")
                objdt = Nothing
            Finally
                GetSearchEventsTemplatesFromXML = objdt
                If Not objdt Is Nothing Then
                    objdt.Dispose()
                    objds.Dispose()
                End If
                objrow = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Proves a DC is reachable with the given credentials: reading NativeObject forces the
        ''' lazy bind to the DC's RootDSE, so bad credentials or an unreachable server raise here.
        ''' On failure the message is optionally shown, always copied to StrErrorMessage, and False
        ''' is returned. The wait cursor is reset on every path.
        ''' </summary>
        Public Function ISServerAccessible(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassword As String, Optional ByVal blnShowMessageBox As Boolean = True, Optional ByRef StrErrorMessage As String = Nothing) As Boolean
            Dim obj As Object = Nothing
            Dim oDE As System.DirectoryServices.DirectoryEntry = Nothing
            Dim blnreturnvalue As Boolean

            Cursor.Current = Cursors.WaitCursor
            Try

                OpenDirectoryEntryObject("LDAP://" & strDCName & "/RootDSE", strUserName, strPassword, System.DirectoryServices.AuthenticationTypes.Secure, oDE)
                obj = oDE.NativeObject
                oDE.Dispose()
                blnreturnvalue = True
            Catch ex As Exception
                If blnShowMessageBox Then
                    MessageBox.Show(ex.Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                StrErrorMessage = ex.Message
                blnreturnvalue = False
            Finally
                If oDE IsNot Nothing Then
                    oDE.Dispose()
                    oDE = Nothing
                End If
                Cursor.Current = Cursors.Default
                ISServerAccessible = blnreturnvalue
            End Try

        End Function

        ''' <summary>
        ''' Returns a DirectoryServer context for the DC, proven by fetching the schema through it.
        ''' When the server is reported down, the DC's dnsHostName is read from its RootDSE and one
        ''' retry is made with that name, for example a short name replaced by its full DNS name. An
        ''' access failure on the first try is rethrown as a new UnauthorizedAccessException without
        ''' the original message; any other failure is logged and gives Nothing.
        ''' </summary>
        Public Function SelectSuitableConnectionFormat(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassword As String) As DirectoryServices.ActiveDirectory.DirectoryContext

            Dim objCtx As DirectoryServices.ActiveDirectory.DirectoryContext = Nothing
            Dim obj As Object
            Dim strTempDCName As String = String.Empty
            obj = Nothing
            Dim objCtxType As DirectoryServices.ActiveDirectory.DirectoryContextType = DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer

            ' OpenContext catches and logs its own errors; if it fails objCtx stays Nothing and
            ' the function ends returning Nothing.
            OpenContext(objCtxType, strDCName, strUserName, strPassword, objCtx)
            Try
                If Not objCtx Is Nothing Then

                    obj = DirectoryServices.ActiveDirectory.ActiveDirectorySchema.GetSchema(objCtx)
                    Return objCtx

                End If
            Catch ex1 As DirectoryServices.ActiveDirectory.ActiveDirectoryServerDownException
                WriteToLog(MODULE_NAME, "selectsuitableconnectionformat", ex1.Message & "-using the dc name" & strDCName, Err.Number, "")
                objCtx = Nothing
                obj = Nothing
                strTempDCName = GetDomainControllerProperties(strDCName, strUserName, strPassword, "dnsHostName")

                ' GetDomainControllerProperties returns Nothing when the attribute is missing or
                ' the lookup fails, in which case no retry is made and Nothing is returned.
                If Not strTempDCName Is Nothing Then
                    objCtxType = DirectoryServices.ActiveDirectory.DirectoryContextType.DirectoryServer
                    OpenContext(objCtxType, strTempDCName, strUserName, strPassword, objCtx)
                    ' The filter lets an access failure on the retry escape: raised inside a Catch
                    ' block, it is not handled by the later Catch clauses of the same Try and
                    ' reaches the caller unchanged after the Finally runs.
                    Try
                        obj = DirectoryServices.ActiveDirectory.ActiveDirectorySchema.GetSchema(objCtx)
                    Catch ex2 As Exception When Not TypeOf ex2 Is UnauthorizedAccessException
                        ' A retry that fails other than on access also yields Nothing.
                        WriteToLog(MODULE_NAME, "selectsuitableconnectionformat", ex2.Message & "-using the dc name" & strTempDCName, 0, "")
                        objCtx = Nothing
                    End Try
                End If

                Return objCtx

            Catch ex1 As System.UnauthorizedAccessException
                Throw New UnauthorizedAccessException
            Catch ex As Exception
                WriteToLog(MODULE_NAME, "selectsuitableconnectionformat", ex.Message & "-using the dc name" & strDCName, 0, "")

                objCtx = Nothing
            Finally
                ' obj holds the ActiveDirectorySchema, disposed through late binding; the returned
                ' context is not affected.
                If obj IsNot Nothing Then obj.Dispose()
                obj = Nothing

            End Try
        End Function
        ''' <summary>
        ''' Creates a DirectoryContext of the given type. With a non-empty password the user name
        ''' and password are used; otherwise the context uses the current identity and the user name
        ''' is ignored, so user "admin" with an empty password yields a current-identity context.
        ''' The context comes back through the Object parameter, and the result is False only when
        ''' the constructor raises.
        ''' </summary>
        Public Function OpenContext(ByRef ctxType As System.DirectoryServices.ActiveDirectory.DirectoryContextType, ByRef strDCName As String, ByRef strConnectAsUserName As String, ByRef strConnectAsPassword As String, ByRef ctx As Object) As Boolean


            Try
                If Not String.IsNullOrEmpty(strConnectAsPassword) Then
                    ctx = New System.DirectoryServices.ActiveDirectory.DirectoryContext(ctxType, strDCName, strConnectAsUserName, strConnectAsPassword)
                Else
                    ctx = New System.DirectoryServices.ActiveDirectory.DirectoryContext(ctxType, strDCName)
                End If

                Return True

            Catch ex As Exception
                WriteToLog(MODULE_NAME, "OpenContext", ex.Message, 0, "")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Reads one RootDSE attribute of a DC, such as dnsHostName, with the given credentials.
        ''' Contains forces the bind, so connection errors land in the Catch and return Nothing; an
        ''' empty DC name or a missing attribute, which is logged, also gives Nothing. A
        ''' multi-valued attribute returns an array from Value, which cannot convert to String and
        ''' so ends in Nothing as well.
        ''' </summary>
        Public Function GetDomainControllerProperties(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByVal strPropertyName As String) As String
            Dim objDE As DirectoryServices.DirectoryEntry
            Dim tempval As String
            Dim strTemp As String
            tempval = Nothing
            objDE = Nothing
            strTemp = String.Empty

            Try

                If Not String.IsNullOrEmpty(strDCName) Then
                    strTemp = "LDAP://" & strDCName & "/rootDSE"
                    OpenDirectoryEntryObject(strTemp, strUserName, strPassWord, System.DirectoryServices.AuthenticationTypes.Secure, objDE)
                    If Not objDE Is Nothing Then
                        If objDE.Properties.Contains(strPropertyName) Then
                            tempval = objDE.Properties(strPropertyName).Value
                        Else
                            WriteToLog(MODULE_NAME, "GetDomainControllerProperties", "Property name doesn't exists. " & "Propertyname =" & strPropertyName & "DC Name = " & strDCName, 0, "")
                        End If
                    End If

                End If

                Return tempval

            Catch ex As Exception
                WriteToLog(MODULE_NAME, "GetDomainControllerProperties", ex.Message, 0, "")
                Return Nothing
            Finally
                ' The Finally disposes the entry after the return value has been taken.
                If Not objDE Is Nothing Then
                    objDE.Dispose()
                End If
                strTemp = String.Empty
            End Try
        End Function

    End Module
End Namespace
