' Opens, closes and queries SQL Server connections for the rest of the program, and creates, drops
' and inspects its databases and tables. OpenSQLConnection is the single entry point for
' connections: it reads the server settings from XML and caches them in the shared SQL fields,
' then builds the connection string from them. Routines that take a database name open their own
' connection to that database or to master and close it before returning. Routines that take a
' SqlConnection expect the caller to have opened it with OpenSQLConnection and to close it with
' CloseSQLCOnnection. Errors are logged through Utilities.WriteToLog and turned into False,
' Nothing or an empty result instead of being rethrown.
Imports System.Data.SqlClient

Public NotInheritable Class Database

    ''' <summary>
    ''' Passed as the source name in every WriteToLog call in this class, so log lines from here can
    ''' be told apart from other classes.
    ''' </summary>
    Private Const CLASS_FILE_NAME As String = "Pelvera.ADChangeTracker.Database"

    ''' <summary>
    ''' ADS_SECURE_AUTHENTICATION
    ''' </summary>
    Public Const ADS_SECURE_AUTHENTICATION As Short = 1

    ''' <summary>
    '''ADS_SERVER_BIND
    ''' </summary>
    Public Const ADS_SERVER_BIND As Short = &H200

    ''' <summary>
    ''' Table Name for SNAP SOURCE
    ''' </summary>
    Public Const SNAP_SOURCE_TABLE_NAME As String = "ADCT_Latest"

    ''' <summary>
    '''  Table Name for SNAP REFERENCE
    ''' </summary>
    Public Const SNAP_REFERENCE_TABLE_NAME As String = "ADCT_LatestRef"

    ''' <summary>
    ''' Table Name for AUDITING Security Logs Table
    ''' </summary>
    Public Const AUDITING_SECURITY_LOGS_TABLE_NAME As String = "ADCT_Logs"

    ''' <summary>
    ''' Details Table Name for AUDITING Security Logs Table
    ''' </summary>
    Public Const AUDITING_SECURITY_LOGS_DUMPS_TABLE_NAME As String = "ADCT_LogDumps"

    ''' <summary>
    '''  Table Name for Auditing Resultant changes
    ''' </summary>
    Public Const AUDITING_RESULTANT_TABLE_NAME As String = "ADCT_CH"

    ''' <summary>
    ''' Table Name for Auditing HISTORY Table
    ''' </summary>
    Public Const AUDITING_HISTORY_TABLE_NAME As String = "ADCT_TS"

    ''' <summary>
    ''' Table Name for Auditing HISTORY DETAILS Table
    ''' </summary>
    Public Const AUDITING_HISTORY_DETAILS_TABLE_NAME As String = "ADCT_TS_D"

    ''' <summary>
    ''' Table Name for Resultant GPO CHanges Table
    ''' </summary>
    Public Const GPO_AUDITING_RESULTANT_TABLE_NAME As String = "ADCT_GPOCH"

    ''' <summary>
    '''  Table Name for Auditing GPO HISTORY DETAILS Table
    ''' </summary>
    Public Const GPO_AUDITING_HISTORY_DETAILS_TABLE_NAME As String = "ADCT_GPOCH_D"

    ''' <summary>
    ''' Table Name for LISTENER Service Info Table
    ''' </summary>
    Public Const LISTENER_SERVICE_INFO_TABLE As String = "ADCT_Listener_Info"

    ''' <summary>
    ''' Table Name for LISTENER Logs Table
    ''' </summary>
    Public Const LISTENER_LOGS_TABLE_NAME As String = "ADCT_Listener_Logs"

    ''' <summary>
    ''' Table Name for LISTENER Alerts Table
    ''' </summary>
    Public Const LISTENER_ALERTS_TABLE_NAME As String = "ADCT_Listener_Alerts"

    ''' <summary>
    ''' SQL Server name
    ''' </summary>
    Public Shared SQLServerName As String

    ''' <summary>
    ''' SQL Server Authentication Type
    ''' </summary>
    Public Shared SQLAuthenticationType As Utilities.SQLServerAuthenticationModeEnum

    ''' <summary>
    ''' SQL Server Login name
    ''' </summary>
    Public Shared SQLServerLoginName As String

    ''' <summary>
    ''' SQL Server Login password
    ''' </summary>
    Public Shared SQLServerLoginAuth As String

    ''' <summary>
    ''' Returns True only when a new connection was opened. The ByRef SQLCn is replaced, and any
    ''' connection passed in is disposed first, so callers must not keep using the old object. On
    ''' failure the reason goes into ErrorMessage and the log, and callingFunction is added to the
    ''' log entry to show which caller failed.
    ''' </summary>
    Public Shared Function OpenSQLConnection(ByVal databaseName As String, ByRef SQLCn As SqlConnection, Optional ByVal callingFunction As String = "", Optional ByRef ErrorMessage As String = "") As Boolean
        Dim retValue As Boolean = False
        Dim bRet As Boolean
        Dim authType As Utilities.SQLServerAuthenticationModeEnum

        ' The caller's previous connection is disposed here even if it was still open, because
        ' SQLCn is about to be replaced by a new instance.
        If SQLCn IsNot Nothing Then
            SQLCn.Dispose()
        End If
        Try
            Try
                'Set name of the Server & Login if not already set

                If String.IsNullOrEmpty(SQLServerLoginName) Then
                    Dim login As String = ""
                    Dim server As String = ""
                    Dim password As String = ""
                    bRet = Utilities.GetSQLServerSettingsFromXML(server, authType, login, password)
                    ' If reading the settings fails, the cached fields keep their old values, and
                    ' an empty server name below makes the call return False without an error
                    ' message.
                    If bRet Then
                        SQLServerName = server
                        SQLServerLoginName = login
                        SQLServerLoginAuth = password
                        SQLAuthenticationType = authType
                    End If
                End If

                If Not String.IsNullOrEmpty(SQLServerName) Then

                    Dim SQLConString As String = String.Empty
                    ' Only the SQL and Windows authentication modes produce a connection string.
                    ' Any other mode leaves it empty, so no connection is created and the function
                    ' returns False. MultipleActiveResultSets lets one connection keep a data
                    ' reader open while other commands run on it.
                    If SQLAuthenticationType = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL Then
                        SQLConString = "Data Source=" & SQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;uid=" & SQLServerLoginName & ";pwd=" & SQLServerLoginAuth
                    ElseIf SQLAuthenticationType = Utilities.SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows Then
                        SQLConString = "Data Source=" & SQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;Integrated Security=True"
                    End If
                    If Not String.IsNullOrEmpty(SQLConString) Then

                        SQLCn = New SqlConnection(SQLConString)

                        Try
                            ' If Open throws, SQLCn still points to the new, unopened connection,
                            ' so callers should check the result rather than test SQLCn for
                            ' Nothing.
                            SQLCn.Open()
                            retValue = True

                        Catch ex As InvalidOperationException
                            ErrorMessage = "Failed to establish SQL connection. Error - " + ex.Message
                            Utilities.WriteToLog(CLASS_FILE_NAME, "OpenSQLConnection" & " - InvalidOperationException" & "Calling Function-" & callingFunction, ex.Message)
                        Catch ex As SqlException
                            ErrorMessage = "Failed to establish SQL connection. Error - " + ex.Message
                            Utilities.WriteToLog(CLASS_FILE_NAME, "OpenSQLConnection" & " - SqlException" & "Calling Function-" & callingFunction, ex.Message)
                        End Try
                    End If
                End If
            Catch ex As Exception
                ErrorMessage = "Failed to establish SQL connection. Error - " + ex.Message
                Utilities.WriteToLog(CLASS_FILE_NAME, "OpenSQLConnection" & "Calling Function-" & callingFunction, ex.Message)
                retValue = False
            End Try
        Finally
            ' The result is set in Finally through the function name, so every path, including the
            ' caught exceptions, returns retValue.
            OpenSQLConnection = retValue
        End Try
    End Function

    ''' <summary>
    ''' Closes, disposes and clears the caller's variable only when the connection is open. A
    ''' connection that is Nothing or already closed is left as it is, so calling this twice on the
    ''' same variable is harmless.
    ''' </summary>
    Public Shared Sub CloseSQLCOnnection(ByRef objSQLcon As SqlConnection)

        If (objSQLcon IsNot Nothing) AndAlso (objSQLcon.State = ConnectionState.Open) Then
            objSQLcon.Close()
            objSQLcon.Dispose()
            objSQLcon = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns True if inputValue holds any of the characters in the list. When replace is True,
    ''' each such character is also changed to an underscore in the caller's string. Example:
    ''' "Audit/2:x*" gives True and becomes "Audit_2_x_". A Nothing input throws inside the Try, is
    ''' logged, and returns False.
    ''' </summary>
    Public Shared Function CheckOrReplaceSpecialCharacters(ByRef inputValue As String, ByVal replace As Boolean) As Boolean

        Dim retValue As Boolean

        Dim specialCharacters() As String = {"/", "\", ":", "*", "?", """", ",", ">", "|"}
        Dim i As Integer = 0
        Try
            ' The loop stops at the first character found, so retValue ends True if any listed
            ' character is present and False only after all of them were checked without a match.
            For i = 0 To specialCharacters.Length - 1
                If inputValue.Contains(specialCharacters(i)) Then
                    retValue = True
                    Exit For
                Else
                    retValue = False
                End If
            Next i

            'Replacing any special character if flag is set
            If replace And retValue Then

                ' This second pass runs only when the first pass found something, and it replaces
                ' every occurrence of each listed character.
                For i = 0 To specialCharacters.Length - 1
                    If inputValue.Contains(specialCharacters(i)) Then
                        inputValue = inputValue.Replace(specialCharacters(i), "_")
                    End If
                Next i

            End If


        Catch ex As Exception
            Utilities.WriteToLog(CLASS_FILE_NAME, "CheckOrReplaceSpecialCharacters()", ex.Message)
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' Opens its own connection to master, looks the name up in SYS.DATABASES and closes the
    ''' connection again. The final check ignores case. A missing row gives Nothing from
    ''' ExecuteScalar, which counts as empty, so the function returns False. Connection or query
    ''' errors are logged and also return False.
    ''' </summary>
    Public Shared Function DoesDatabaseExist(ByVal databaseName As String) As Boolean

        Dim retValue As Boolean = False

        Dim SQLCn As SqlConnection = Nothing
        Dim SQLCmd As SqlCommand
        Dim strRes As String

        strRes = String.Empty

        Try
            If OpenSQLConnection("master", SQLCn, "DoesDatabaseExist-OpenCn", "") Then
                If SQLCn IsNot Nothing Then
                    If SQLCn.State = ConnectionState.Open Then

                        SQLCmd = New SqlCommand("SELECT name from SYS.DATABASES WHERE name=@name", SQLCn)
                        SQLCmd.Parameters.AddWithValue("@name", databaseName)
                        'Since the process can take more than default 30 seconds we are setting it as 0 which results in infinite tiime
                        SQLCmd.CommandTimeout = 0
                        strRes = SQLCmd.ExecuteScalar()

                        SQLCmd.Dispose()

                        If Not String.IsNullOrEmpty(strRes) Then
                            If String.Compare(strRes, databaseName, True) = 0 Then
                                retValue = True
                            End If
                        End If
                    End If
                    CloseSQLCOnnection(SQLCn)
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog(CLASS_FILE_NAME, "DoesDatabaseExist()", ex.Message)
        Finally
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' For each non-empty name, drops the database if it exists and then creates it empty with the
    ''' simple recovery model. One master connection and one command are reused for every name.
    ''' Errors stop the loop, are logged and are also shown in a message box.
    ''' </summary>
    Public Shared Sub DeleteAndCreateSQLDataBase(ByVal DataBaseNames() As String)
        Dim oConnection As SqlConnection = Nothing
        Dim oCommand As New SqlCommand
        Dim strdb As Object
        Dim dbname As String
        Dim bRetVal As Boolean = False
        Try
            If DataBaseNames Is Nothing Then
                Return
            End If

            If OpenSQLConnection("master", oConnection, "DeleteAndCreateSQLDataBase", "") Then

                oCommand.Connection = oConnection
                For Each dbname In DataBaseNames
                    If Not String.IsNullOrEmpty(dbname) Then
                        oCommand.CommandText = "use master SELECT name from SYS.DATABASES WHERE name=@name"
                        ' The parameter is cleared after each lookup because the same command
                        ' object is reused for the next name, and adding @name a second time would
                        ' fail.
                        oCommand.Parameters.AddWithValue("@name", dbname)
                        strdb = oCommand.ExecuteScalar()
                        oCommand.Parameters.Clear()

                        ' This comparison is case-sensitive. A missing database gives Nothing in
                        ' strdb, which never matches a non-empty name, so only the create step
                        ' runs.
                        If String.Compare(strdb, dbname) = 0 Then
                            'Already data base exits- Delete it.
                            DeleteDataBase(dbname)
                        End If
                        ' Doubling any "]" keeps the name inside the bracket quoting. For example
                        ' a]b becomes [a]]b].
                        oCommand.CommandText = "Create Database [" & dbname.Replace("]", "]]") & "]"
                        oCommand.ExecuteNonQuery()
                        bRetVal = True

                        ' A failure to set the recovery model is only logged. The database stays
                        ' created and the loop moves on to the next name.
                        Try
                            oCommand.CommandText = "ALTER DATABASE [" & dbname.Replace("]", "]]") & "] SET RECOVERY SIMPLE"
                            oCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            WriteToLog(CLASS_FILE_NAME, "DeleteAndCreateSQLDataBase", "Error occurred while setting recovery model - " & ex.Message)
                        End Try
                    End If
                Next
                oCommand.Dispose()
                CloseSQLCOnnection(oConnection)
            End If
        Catch ex As Exception
            Utilities.WriteToLog(CLASS_FILE_NAME, "DeleteAndCreateSQLDataBase", ex.Message)
            MsgBox(ex.Message)
        Finally
            oCommand.Dispose()
            ' The Finally block repeats the cleanup. CloseSQLCOnnection has already set
            ' oConnection to Nothing on the normal path, so this second call does nothing, and
            ' disposing the command twice is allowed.
            CloseSQLCOnnection(oConnection)
        End Try
    End Sub

    ''' <summary>
    ''' Drops each named database that exists, using a single master connection. Unlike
    ''' DeleteDataBase, it does not switch the database to single-user mode first, so the drop fails
    ''' if other sessions are still using it. That error is logged and ends the loop.
    ''' </summary>
    Public Shared Sub CheckAndDeleteSQLDataBase(ByVal DataBaseNames() As String)
        Dim oConnection As SqlConnection = Nothing
        Dim oCommand As New SqlCommand
        Dim strdb As Object
        Dim dbname As String
        Dim bRetVal As Boolean = False
        Try
            If DataBaseNames Is Nothing Then
                Return
            End If

            If OpenSQLConnection("master", oConnection, "CheckAndDeleteSQLDataBase", "") = True Then

                oCommand.Connection = oConnection
                For Each dbname In DataBaseNames
                    If Not String.IsNullOrEmpty(dbname) Then
                        oCommand.CommandText = "SELECT name from SYS.DATABASES WHERE name=@name"
                        oCommand.Parameters.AddWithValue("@name", dbname)
                        strdb = oCommand.ExecuteScalar()
                        oCommand.Parameters.Clear()

                        ' This is the same case-sensitive match as in DeleteAndCreateSQLDataBase.
                        ' Names that are not found are skipped silently.
                        If String.Compare(strdb, dbname) = 0 Then
                            'Already data base exits- Delete it.
                            oCommand.CommandText = "Drop Database [" & dbname.Replace("]", "]]") & "]"
                            oCommand.ExecuteNonQuery()
                        End If
                        bRetVal = True
                    End If
                Next

                oCommand.Dispose()
                CloseSQLCOnnection(oConnection)
            End If
        Catch ex As Exception
            Utilities.WriteToLog(CLASS_FILE_NAME, "CheckAndDeleteSQLDataBase", ex.Message)

        Finally
            oCommand.Dispose()
            CloseSQLCOnnection(oConnection)
        End Try
    End Sub

    ''' <summary>
    ''' Cleans up the name and then creates the database with the simple recovery model. Returns
    ''' True once CREATE succeeds, even if setting the recovery model fails. Because databaseName is
    ''' ByVal, the caller never sees the cleaned-up name, so callers that rely on a name with
    ''' special characters must clean it up the same way.
    ''' </summary>
    Public Shared Function CreateDatabase(ByVal databaseName As String) As Boolean

        Dim bRetVal As Boolean = False

        Dim commSql As New SqlCommand
        Dim errorMsg As String = ""
        Dim oConnection As SqlConnection = Nothing

        Try

            ' Names longer than 122 characters are cut to their first 122 characters before any
            ' replacement. For example, a 130-character name loses its last 8 characters.
            If (databaseName.Length > 122) Then databaseName = databaseName.Substring(0, 122)
            ' The return value is ignored. This call is only used to replace special characters
            ' with underscores, so "Site:A/B" is created as [Site_A_B].
            CheckOrReplaceSpecialCharacters(databaseName, True)

            If OpenSQLConnection("master", oConnection, "CreateDatabase-OpenCn-master", "") Then
                If oConnection IsNot Nothing Then
                    If oConnection.State = ConnectionState.Open Then
                        commSql.Connection = oConnection
                        commSql.CommandText = "Create Database [" & databaseName.Replace("]", "]]") & "]"
                        commSql.ExecuteNonQuery()
                        bRetVal = True

                        Try
                            commSql.CommandText = "ALTER DATABASE [" & databaseName.Replace("]", "]]") & "] SET RECOVERY SIMPLE"
                            commSql.ExecuteNonQuery()
                        Catch ex As Exception
                            WriteToLog(CLASS_FILE_NAME, "CreateDatabase", "Error occurred while setting recovery model - " & ex.Message)
                        End Try
                    End If

                End If

            End If
        Catch ex As Exception
            bRetVal = False
            ' The failing command text is logged along with the message, so a reader can tell a
            ' CREATE failure from a failure to open the connection.
            WriteToLog(CLASS_FILE_NAME, "CreateDatabase()", "Error Occured while creating DataBase - " & ex.Message & "- " & commSql.CommandText)
        Finally
            commSql.Dispose()
            CloseSQLCOnnection(oConnection)
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Drops a database through a connection opened on that same database, so a database that does
    ''' not exist, or cannot be opened, makes the connection fail and returns False. The batch
    ''' switches to master first so that this session is not using the database it is dropping.
    ''' </summary>
    Public Shared Function DeleteDataBase(ByVal databaseName As String) As Boolean
        Dim oCommand As New SqlCommand
        Dim bRetVal As Boolean = False
        Dim oConnection As SqlConnection = Nothing

        Try
            If OpenSQLConnection(databaseName, oConnection) Then
                If oConnection IsNot Nothing Then
                    If oConnection.State = ConnectionState.Open Then
                        oCommand.Connection = oConnection
                        Try
                            ' Forces other sessions out by switching to single-user mode and
                            ' rolling back their open work. If this fails it is only logged, and
                            ' the DROP is still attempted.
                            oCommand.CommandText = "USE master ALTER DATABASE [" & databaseName.Replace("]", "]]") & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
                            oCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            WriteToLog(CLASS_FILE_NAME, "DeleteDataBase1", ex.Message)
                        End Try

                        oCommand.CommandText = "Use master Drop Database [" & databaseName.Replace("]", "]]") & "]"
                        oCommand.ExecuteNonQuery()
                        bRetVal = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "DeleteDataBase2", ex.Message)
        Finally
            ' The command is only released here, not disposed. The connection is closed only if it
            ' is still open.
            oCommand = Nothing
            CloseSQLCOnnection(oConnection)
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows on the caller's open connection, with no command
    ''' timeout. Returns True only if the connection was open and the statement did not throw.
    ''' Failures are logged together with the SQL text and the caller's name.
    ''' </summary>
    Public Shared Function ExecuteQuery(ByVal SQLQuery As String, ByRef objcn As SqlConnection, Optional ByVal callingFunction As String = "") As Boolean
        Dim bRetVal As Boolean = False
        Dim objCmd As SqlCommand
        Try
            objCmd = New SqlCommand

            Using objCmd
                ' Set the properties of the Command Variable
                If (objcn IsNot Nothing) AndAlso (objcn.State = ConnectionState.Open) Then
                    objCmd.CommandText = SQLQuery
                    objCmd.Connection = objcn
                    objCmd.CommandTimeout = 0
                    objCmd.ExecuteNonQuery()
                    bRetVal = True
                    objCmd.CommandText = "" ' Reset the Text
                End If
                ' The Using block disposes objCmd again when it ends. The explicit Dispose here
                ' only means the object is disposed twice, which is allowed.
                If objCmd IsNot Nothing Then objCmd.Dispose()
            End Using
        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "ExecuteQuery()", ex.Message & "-" & SQLQuery & "Calling Function-" & callingFunction)
        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Fills dTable from SQLQuery and leaves dAdapter set up with an INSERT command from
    ''' SqlCommandBuilder, so rows the caller adds to dTable can later be written back through the
    ''' adapter. The command builder can only generate commands for a query on a single table. If
    ''' the connection is not open, the function returns False, dTable is Nothing and dAdapter is
    ''' left unchanged.
    ''' </summary>
    Public Shared Function OpenWritableDatatable(ByVal SQLQuery As String, ByRef SQLCn As SqlConnection, ByRef dAdapter As SqlDataAdapter, ByRef dTable As DataTable) As Boolean
        Dim retValue As Boolean = False

        Try
            'Set The Rowset to Nothing.
            dTable = Nothing

            'If SQLCn and SQLCmd are already set and status is open then create Recordset
            If (SQLCn IsNot Nothing) AndAlso (SQLCn.State = ConnectionState.Open) Then
                'Instantiates Command and Data Adapter Object
                dAdapter = New SqlDataAdapter(SQLQuery, SQLCn)

                ' Sets the Insert Command for the data adapter
                Dim commands As New SqlCommandBuilder(dAdapter)
                ' Only the insert command is assigned. Updating or deleting rows through this
                ' adapter relies on whatever SqlCommandBuilder provides on its own.
                dAdapter.InsertCommand = commands.GetInsertCommand
                dTable = New DataTable
                dAdapter.Fill(dTable)
                retValue = True
            End If

        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "OpenWritableDatatable()", ex.Message & " - " & SQLQuery)
            dTable = Nothing
        Finally
            ' Assigning the result in Finally means a failed Fill returns False with dTable set
            ' back to Nothing.
            OpenWritableDatatable = retValue
        End Try

    End Function

    ''' <summary>
    ''' Counterpart of OpenWritableDatatable. It disposes the table and the adapter and clears both
    ''' of the caller's variables, so it is safe to call again on the same variables.
    ''' </summary>
    Public Shared Sub CloseWritableDatatable(ByRef dAdapter As SqlDataAdapter, ByRef dTable As DataTable)
        Try
            If dTable IsNot Nothing Then
                dTable.Dispose()
                dTable = Nothing
            End If

            If dAdapter IsNot Nothing Then
                dAdapter.Dispose()
                dAdapter = Nothing
            End If

        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "CloseWritableDatatable()", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the query through a temporary adapter and returns the filled table. A connection that
    ''' is not open gives an empty table, and a query error gives Nothing, so callers must tell "no
    ''' rows" apart from "failed".
    ''' </summary>
    Public Shared Function OpenDataTableWithQuery(ByVal query As String, ByRef objCn As SqlConnection, Optional ByVal callingFunction As String = "") As DataTable
        Dim tldataTable As New DataTable
        Dim dataAdapter As SqlDataAdapter = Nothing

        Try

            If (objCn IsNot Nothing) AndAlso (objCn.State = ConnectionState.Open) Then
                dataAdapter = New SqlDataAdapter(query, objCn)
                dataAdapter.Fill(tldataTable)
            End If

        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "OpenDataTableWithQuery() -" & callingFunction, ex.Message & " - " & query)
            tldataTable = Nothing
        Finally
            If tldataTable IsNot Nothing Then tldataTable.Dispose()
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()
        End Try

        Return tldataTable
    End Function

    ''' <summary>
    ''' Returns an open reader on the caller's connection, or Nothing if the connection is not open
    ''' or the query fails. The caller owns the reader and must close it. The
    ''' MultipleActiveResultSets setting from OpenSQLConnection lets other commands run on the same
    ''' connection while the reader is open. There is no command timeout.
    ''' </summary>
    Public Shared Function OpenDataReaderWithQuery(ByVal query As String, ByRef objSQLCon As SqlConnection, Optional ByVal callingFunction As String = "") As SqlDataReader
        Dim sqlReader As SqlDataReader = Nothing
        Dim sqlCmd As SqlCommand

        Try
            If objSQLCon IsNot Nothing Then
                If objSQLCon.State = ConnectionState.Open Then
                    sqlCmd = New SqlCommand(query, objSQLCon)
                    sqlCmd.CommandTimeout = 0
                    sqlReader = sqlCmd.ExecuteReader()
                    sqlCmd.Dispose()
                End If
            End If
        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "OpenDataReaderWithQuery()", ex.Message & " - " & query)
            sqlReader = Nothing

        Finally
            OpenDataReaderWithQuery = sqlReader
        End Try

    End Function

    ''' <summary>
    ''' Looks the name up in SYS.TABLES of the database the connection is currently using. The
    ''' lookup ignores the schema, so a table with this name in any schema counts. The final
    ''' CompareTo check is case-sensitive, so "adct_ch" does not match a table named "ADCT_CH" even
    ''' if the server lookup found it.
    ''' </summary>
    Public Shared Function DoesTableExistsInDatabase(ByRef connection As SqlConnection, ByVal tableName As String) As Boolean
        Dim cmdSql As SqlCommand = Nothing

        Dim blnRetVal As Boolean = False
        Dim strRes As Object = Nothing

        Try
            If connection IsNot Nothing Then
                If connection.State = ConnectionState.Open Then
                    cmdSql = New SqlCommand("SELECT name FROM SYS.TABLES WHERE [name]=@name", connection)
                    cmdSql.Parameters.AddWithValue("@name", tableName)
                    strRes = cmdSql.ExecuteScalar()
                    cmdSql.Dispose()
                    blnRetVal = False
                    ' ExecuteScalar gives Nothing when no row matches, which counts as empty here,
                    ' so the function returns False.
                    If Not String.IsNullOrEmpty(strRes) Then
                        If tableName.CompareTo(strRes) = 0 Then
                            blnRetVal = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "DoesTableExistsInDatabase()", ex.Message)
        Finally
            If cmdSql IsNot Nothing Then cmdSql.Dispose()
        End Try

        DoesTableExistsInDatabase = blnRetVal
    End Function
    ''' <summary>
    ''' Returns the name of every table in the connection's current database, or an empty list if it
    ''' has none. Returns Nothing when the connection is not open or the query fails, so callers
    ''' must check for Nothing before looping.
    ''' </summary>
    Public Shared ReadOnly Property GetAllTableNamesinDB(ByVal SQLCon As SqlConnection) As List(Of String)
        Get
            Dim objSQLCmd As SqlCommand = Nothing
            Dim objSQLReader As SqlDataReader = Nothing
            Dim bRetVal As Boolean = False
            Dim tableNames As List(Of String) = Nothing

            Try
                If (SQLCon IsNot Nothing) AndAlso (SQLCon.State = ConnectionState.Open) Then
                    'Query the table & get the recordset
                    objSQLCmd = New SqlCommand("SELECT name FROM SYS.TABLES", SQLCon)

                    'Returns the data reader on the next record
                    objSQLReader = objSQLCmd.ExecuteReader()
                    ' The command is disposed right after ExecuteReader while the reader stays in
                    ' use. The reader is closed in Finally, whether the loop finished or threw.
                    objSQLCmd.Dispose()

                    tableNames = New List(Of String)
                    While objSQLReader.Read = True
                        tableNames.Add(objSQLReader.Item(0).ToString)
                    End While

                End If
                Return tableNames
            Catch ex As Exception
                WriteToLog(CLASS_FILE_NAME, "GetAllTableNamesinDB()", ex.Message)
                Return Nothing
            Finally
                If objSQLReader IsNot Nothing Then
                    objSQLReader.Close()
                    objSQLReader = Nothing
                End If
                If objSQLCmd IsNot Nothing Then objSQLCmd.Dispose()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Deletes rows from strTableName on the caller's open connection. All rows are deleted when
    ''' strCondition is blank, otherwise only the matching ones. Both the table name and the
    ''' condition are inserted into the SQL text as they are. Example: Zap("ADCT_CH", cn, "ID &gt;
    ''' 5") runs "Delete from ADCT_CH WHERE ID &gt; 5", while Zap("ADCT_CH", cn) runs "Delete from
    ''' ADCT_CH".
    ''' </summary>
    Public Shared Function Zap(ByVal strTableName As String, ByRef objSQLCon As SqlConnection, Optional ByVal strCondition As String = "") As Boolean

        Dim bRetVal As Boolean

        Dim strSQL As String

        Try
            ' Passing Nothing as strCondition makes Trim throw. That error is logged and the
            ' function returns False.
            strSQL = "Delete from " & strTableName & IIf(Len(strCondition.Trim) > 0, " WHERE " & strCondition, "")

            If (objSQLCon IsNot Nothing) AndAlso (objSQLCon.State = ConnectionState.Open) Then
                If ExecuteQuery(strSQL, objSQLCon, "Zap") = True Then
                    bRetVal = True
                End If
            End If

        Catch ex As Exception
            bRetVal = False
            WriteToLog(CLASS_FILE_NAME, "Zap", ex.Message)
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Returns the column names of every table with this name, taken from
    ''' INFORMATION_SCHEMA.COLUMNS in the current database. Tables with the same name in different
    ''' schemas have their columns merged into one list. An empty list means no table was found, and
    ''' Nothing means the connection was not open or the query failed.
    ''' </summary>
    Public Shared ReadOnly Property GetAllColumnsNamesFromTable(ByVal SQLCon As SqlConnection, ByVal strTableName As String) As List(Of String)
        Get
            Dim objSQLCmd As SqlCommand = Nothing
            Dim objSQLReader As SqlDataReader = Nothing
            Dim bRetVal As Boolean = False
            Dim colNames As List(Of String) = Nothing

            Try
                If (SQLCon IsNot Nothing) AndAlso (SQLCon.State = ConnectionState.Open) Then
                    'Query the table & get the recordset
                    objSQLCmd = New SqlCommand("SELECT COLUMN_NAME FROM information_schema.columns WHERE TABLE_NAME=@tableName", SQLCon)
                    objSQLCmd.Parameters.AddWithValue("@tableName", strTableName)
                    'Returns the data reader on the next record
                    objSQLReader = objSQLCmd.ExecuteReader()
                    objSQLCmd.Dispose()

                    colNames = New List(Of String)
                    While objSQLReader.Read = True
                        colNames.Add(objSQLReader.Item(0).ToString)
                    End While

                End If
                Return colNames
            Catch ex As Exception
                WriteToLog(CLASS_FILE_NAME, "GetAllColumnsNamesFromTable", ex.Message)
                Return Nothing
            Finally
                If objSQLReader IsNot Nothing Then
                    objSQLReader.Close()
                    objSQLReader = Nothing
                End If
                If objSQLCmd IsNot Nothing Then objSQLCmd.Dispose()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Opens its own connection to strDBName and returns True only if the table exists and its
    ''' SELECT returns at least one row. A missing table, an empty table or any error all return
    ''' False.
    ''' </summary>
    Public Shared Function HasData(ByVal strDBName As String, ByVal strTableName As String) As Boolean
        Dim bRetVal As Boolean = False

        Dim objSQLCmd As New SqlCommand
        Dim objSQLRD As SqlDataReader = Nothing
        Dim SQLCon As SqlConnection = Nothing

        Try
            If OpenSQLConnection(strDBName, SQLCon) = True Then
                If SQLCon IsNot Nothing Then
                    If SQLCon.State() = ConnectionState.Open Then
                        If DoesTableExistsInDatabase(SQLCon, strTableName) = True Then
                            objSQLCmd.Connection = SQLCon
                            ' Only HasRows is checked, so the reader never moves past the first
                            ' row.
                            objSQLCmd.CommandText = "SELECT * FROM [" & strTableName.Replace("]", "]]") & "]"

                            'Returns the data reader on the next record
                            objSQLRD = objSQLCmd.ExecuteReader()

                            If objSQLRD IsNot Nothing Then
                                If objSQLRD.HasRows = True Then
                                    bRetVal = True
                                    objSQLRD.Close()
                                End If
                            End If
                        End If
                    End If
                    CloseSQLCOnnection(SQLCon)
                End If
            End If
        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, "HasData", ex.Message)
            bRetVal = False
        Finally
            ' Closes the connection if an exception skipped the normal close, for example when the
            ' SELECT failed.
            If SQLCon IsNot Nothing Then
                If SQLCon.State = ConnectionState.Open Then
                    SQLCon.Close()
                End If
            End If
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Copies all rows of SourceDatatable into the destination table on the caller's open
    ''' connection. Columns are matched by position because no column mappings are set. A BatchSize
    ''' of 0 sends all rows as a single batch. The result is set only after WriteToServer succeeds,
    ''' so any failure returns the default value False.
    ''' </summary>
    Public Shared Function BulkCopyUsingDataTable(ByRef SqlConnection As SqlConnection, ByVal SourceDatatable As DataTable, ByVal DestinaltionTableName As String, ByVal BatchSize As Integer) As Boolean
        Try
            Using bulkCopy = New SqlBulkCopy(SqlConnection)
                ' Rows are sent to the server in batches of BatchSize.
                bulkCopy.BatchSize = BatchSize
                bulkCopy.DestinationTableName = DestinaltionTableName
                ' A SqlException from the copy is logged. Any other exception is also
                ' logged.
                Try
                    bulkCopy.WriteToServer(SourceDatatable)
                    BulkCopyUsingDataTable = True
                Catch ex As SqlException
                    WriteToLog(CLASS_FILE_NAME, "BulkCopyUsingDataTable", ex.Message)
                End Try
            End Using
        Catch ex As Exception
            ' Errors from creating the bulk copy or setting its properties end up here and are
            ' logged with an empty method name.
            WriteToLog(CLASS_FILE_NAME, "", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row from SQLQuery, using the default command timeout.
    ''' Returns Nothing if there are no rows or the query fails, and DBNull.Value if the value is
    ''' NULL. Callers must handle all three cases before converting the result.
    ''' </summary>
    Public Shared Function GetSingleValueFromTable(ByVal SQLQuery As String, ByRef objcn As SqlConnection, Optional ByVal callingFunction As String = Nothing) As Object
        Dim objCmd As SqlCommand = Nothing
        Try
            objCmd = New SqlCommand(SQLQuery, objcn)
            ' Returning from inside the Try still runs the Finally block, so the command is
            ' disposed on both the success and the error paths.
            Return objCmd.ExecuteScalar()
        Catch ex As Exception
            WriteToLog(CLASS_FILE_NAME, callingFunction & " - " & "GetSingleValueFromTable", ex.Message)
        Finally
            If objCmd IsNot Nothing Then objCmd.Dispose()
        End Try
        Return Nothing
    End Function

End Class
