/*
 * Opens SQL Server connections from static credentials, reads server settings from an XML file,
 * checks for and creates the two event tables, and bulk copies event rows inside a transaction.
 * Connection strings are built from DBCredentials, and the XML path comes from the static _appPath
 * set through SetAppPath. Every method catches its exceptions and writes them to _appLogs instead
 * of rethrowing. Callers therefore see failure only as an empty list, a false result, or a
 * connection that is not open. GetAllColumnsNamesFromTableAsync, BulkCopy_InsertAsync and
 * GetEventIDAsync close the connection they are given. Of these three, only BulkCopy_InsertAsync
 * and GetEventIDAsync reopen a closed connection first, so the order of calls on a shared
 * connection matters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace EventLogCollector
{
    /// <summary>
    /// Class Name:         DatabaseOperations
    /// File Name:          DatabaseOperations.cs
    /// Description:        A class containing database operations to perform SQL Server bulk insertion of event log data
    /// </summary>
    public class DatabaseOperations
    {
        /// <summary>
        /// Created in the constructor. Every catch block in this class writes here, passing 0 and
        /// "" as the last two arguments.
        /// </summary>
        public IWriteLog _appLogs = null; //Log file object

        #region ** Constant Variables **

        /// <summary>
        /// Used as the first argument of log entries; _className is used as the second argument by
        /// the two table-creation methods.
        /// </summary>
        private string _applicationName = "EventLogCollector";
        private string _className = "DatabaseOperations";

        #endregion

        #region ** Private Variables **

        /// <summary>
        /// Written by OpenSqlConnection from DBCredentials and by GetSqlServerSettingsFromXMLAsync
        /// from each XML row, so it holds whichever value was written last.
        /// </summary>
        private string _sqlServerName = string.Empty;
        /// <summary>
        /// Copied from DBCredentials on every OpenSqlConnection call. It chooses between the
        /// SQL-login and the integrated-security connection string.
        /// </summary>
        private SQLServerAuthenticationModeEnum _authenticationMode; //AuthenticationMode
        /// <summary>
        /// Set from the "Authentication Mode" column of the last row read by
        /// GetSqlServerSettingsFromXMLAsync.
        /// </summary>
        private SQLServerAuthenticationModeEnum _settingsAuthenticationMode;
        /// <summary>
        /// Shared by DoesTableExistsInDatabaseAsync and ExecuteQueryAsync. Each of them assigns a
        /// new command here and disposes it in its finally block.
        /// </summary>
        private SqlCommand _sqlCommand; //sqlCommand
        /// <summary>
        /// Replaced with a new list at the start of each GetAllColumnsNamesFromTableAsync call, so
        /// a list returned by an earlier call is not changed by a later one.
        /// </summary>
        private List<string> _columnNames;
        /// <summary>
        /// Static, so one XML settings path is shared by every instance. It is set through
        /// SetAppPath and read as the full file path by GetSqlServerSettingsFromXMLAsync.
        /// </summary>
        public static string _appPath;
        #endregion

        #region ** Public Variables **

        /// <summary>
        /// These four properties only store values. OpenSqlConnection reads DBCredentials instead,
        /// so setting them here does not change how a connection is built.
        /// </summary>
        private string _sqlServerNameValue;
        public string SQLServerName { get { return _sqlServerNameValue; } set { _sqlServerNameValue = value; } }

        private SQLServerAuthenticationModeEnum _authenticationModeValue;
        public SQLServerAuthenticationModeEnum AuthenticationMode { get { return _authenticationModeValue; } set { _authenticationModeValue = value; } }

        private string _userNameValue;
        public string UserName { get { return _userNameValue; } set { _userNameValue = value; } }

        private string _passWordValue;
        public string PassWord { get { return _passWordValue; } set { _passWordValue = value; } }

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public DatabaseOperations()
        {
            // Each instance gets its own log writer.
            _appLogs = new WriteLog(); //Initialize WriteLog class object
        }

        /// <summary>
        /// OpenSqlConnection()
        /// Open an SQL connection with the given SQL Server name, database name, username and password
        /// </summary>
        /// <param name="sqlDbName"></param>
        /// <returns>SqlConnection object</returns>
        public async Task<SqlConnection> OpenSqlConnection(string sqlDbName)
        {
            // The password and user name stay in locals. Only the server name is kept in the
            // _sqlServerName field.
            string mstrPwd = string.Empty, str = string.Empty, mstrUsrName = string.Empty, mstrDbName = string.Empty, strConn = string.Empty;
            // Created before the try block so that a connection object is returned even when
            // building or opening it fails. The caller must check State to learn whether it
            // opened.
            SqlConnection objCn = new SqlConnection();
            bool connected = false;

            try
            {
                // Credentials come from the static DBCredentials at call time, so changes made
                // there between calls take effect on the next open.
                _sqlServerName = DBCredentials.SQLServerName;
                mstrUsrName = DBCredentials.UserName;
                mstrPwd = DBCredentials.PassWord;
                _authenticationMode = DBCredentials.AuthenticationMode;

                // A blank server name leaves strConn empty. An authentication mode that is neither
                // SQL nor Windows also leaves it empty.
                if (!string.IsNullOrWhiteSpace(_sqlServerName))
                {
                    mstrDbName = sqlDbName;
                    if (_authenticationMode == SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL)
                    {
                        // For example, server "SRV" and database "Events" give "Data
                        // Source=SRV;Initial catalog=Events;MultipleActiveResultSets=TRUE;Persist
                        // Security Info=True;uid=…;pwd=…". Values are joined as given, with no
                        // escaping. MultipleActiveResultSets lets several readers be open on the
                        // connection at once.
                        strConn = "Data Source=" + _sqlServerName + ";Initial catalog=" + mstrDbName + ";" + "MultipleActiveResultSets=TRUE;Persist Security Info=True;uid=" + mstrUsrName + ";pwd=" + mstrPwd + "";
                    }
                    else if (_authenticationMode == SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows)
                    {
                        strConn = "Data Source=" + _sqlServerName + ";Initial catalog=" + mstrDbName + ";" + "MultipleActiveResultSets= TRUE;Integrated Security=True";
                    }
                }

                // With no connection string set, OpenAsync throws InvalidOperationException. The
                // first catch below handles that, so an empty string ends in a logged error and a
                // closed connection.
                if (!string.IsNullOrWhiteSpace(strConn))
                {
                    objCn.ConnectionString = strConn;
                }

                try
                {
                    // A freshly created connection is closed, so this check leads straight to
                    // OpenAsync.
                    if (objCn.State != ConnectionState.Open)
                    {
                        await objCn.OpenAsync();
                        connected = true;
                    }
                }
                catch (InvalidOperationException ex)
                {
                    // The server and user name are logged to identify the failed target. The
                    // password is not written.
                    _appLogs.WriteToLog(_applicationName, "Open SQL connection()", "Server Name = '" + _sqlServerName + "', UserName = '" + mstrUsrName + "'", 0, "");
                    str = "Failed to establish SQL connection. Error - " + ex.Message;
                    _appLogs.WriteToLog(_applicationName, "OpenSQLConnection - InvalidOperationException", str, 0, "");
                }
                catch (SqlException ex)
                {
                    _appLogs.WriteToLog(_applicationName, "Open SQL connection()", "Server Name = '" + _sqlServerName + "',UserName = '" + mstrUsrName + "'", 0, "");
                    str = "Failed to establish SQL connection. Error - " + ex.Message;
                    _appLogs.WriteToLog(_applicationName, "OpenSQLConnection - SqlException", str, 0, "");
                }
            }
            catch (Exception ex)
            {
                str = "Failed to establish SQL connection. Error - " + ex.Message;
                _appLogs.WriteToLog(_applicationName, "OpenSQLConnection", ex.Message, 0, "");
                connected = false;
            }

            // The connection is returned whether or not it opened. The local connected flag is not
            // part of the result.
            return await Task.FromResult(objCn);
        }

        /// <summary>
        /// GetSqlServerSettingsFromXMLAsync()
        /// Read the XML file and retrieve the the SQL server name, database name, username and password 
        /// </summary>
        /// <returns>List of strings-SQL Server details</returns>
        public async Task<List<string>> GetSqlServerSettingsFromXMLAsync()
        {
            string mstrPwd = string.Empty, mstrUsrName = string.Empty;
            DataSet ds = new DataSet();
            List<string> list = new List<string>();
            // This table is only a placeholder with the expected columns. When the file exists, it
            // is replaced by the table read from the XML at the next step.
            DataTable dt = new DataTable("tblSQLServerSettings");
            try
            {
                // The path is tested with File.Exists, so it must name the XML file itself. A null
                // path makes File.Exists false and takes the else branch.
                string xmlFilePath = _appPath;

                #region Creating DataTable
                //Adding columns for the table
                dt.Columns.Add("SQL Server Name", typeof(string));
                dt.Columns.Add("Authentication Mode", typeof(string));
                dt.Columns.Add("User Name", typeof(string));
                #endregion

                // If the file is absent, the method returns an empty list.
                if (File.Exists(xmlFilePath))
                {
                    //Reads the xml file at specified path
                    ds.ReadXml(xmlFilePath);
                    // DataSet.Tables returns null when the XML holds no table of this name; the
                    // method then returns an empty list.
                    dt = ds.Tables["tblSQLServerSettings"];
                    if (dt != null)
                    {
                        if (dt.Rows.Count > 0)
                        {
                            // Each row adds two entries, server name then user name. Two rows give
                            // [server0, user0, server1, user1]. The settings fields keep the
                            // values of the last row.
                            foreach (DataRow objRow in dt.Rows)
                            {
                                _sqlServerName = objRow["SQL Server Name"].ToString(); //SQL Server Name
                                list.Add(_sqlServerName);
                                // A row without a "User Name" or "Authentication Mode" column
                                // makes the indexer throw ArgumentException. The outer catch logs
                                // it and returns only the entries added before that point.
                                mstrUsrName = objRow["User Name"].ToString(); //User Name
                                list.Add(mstrUsrName);

                                // The column text is mapped as "0" to Windows and "1" to SQL
                                // authentication. Any other text, such as "2" or empty, becomes
                                // Unknown. No password is read from the file.
                                if (objRow["Authentication Mode"].ToString() == "0")
                                {
                                    _settingsAuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows;
                                }
                                else if (objRow["Authentication Mode"].ToString() == "1")
                                {
                                    _settingsAuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL;
                                }
                                else
                                {
                                    _settingsAuthenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeUnknown;
                                }
                            }
                        }
                    }
                }
                else
                {
                    //Insert the table to dataset
                    ds.Tables.Add(dt);
                }
            }
            catch (Exception ex)
            {
                // Errors such as malformed XML are logged, and the partly filled list is still
                // returned.
                _appLogs.WriteToLog(_applicationName, "GetSQLServerSettingsFromXML", ex.Message, 0, "");
            }
            // When the file exists, dt holds the table read from the DataSet, and disposing ds
            // afterwards releases the rest.
            if (dt != null) dt.Dispose();
            ds.Dispose();

            return await Task.FromResult(list);
        }

        /// <summary>
        /// DoesTableExistsInDatabaseAsync()
        /// Check if table exists in the database
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="objCn"></param>
        /// <returns>true or false</returns>
        public async Task<bool> DoesTableExistsInDatabaseAsync(string tableName, SqlConnection objCn)
        {
            string tname = string.Empty;
            bool table = false;
            try
            {
                // A null connection skips the query, and the method returns false.
                if (objCn != null)
                {
                    if (objCn.State != ConnectionState.Open)
                    {
                        // The connection is opened here if needed and is left open for the caller.
                        await objCn.OpenAsync();
                    }
                    if (objCn.State == ConnectionState.Open)
                    {
                        // Looks the name up in sys.tables of the connection's current database.
                        // The name is passed through Quotes, so an embedded ' is doubled inside
                        // the literal.
                        _sqlCommand = new SqlCommand("SELECT name FROM SYS.TABLES " +
                            "WHERE [name]=" + Quotes(tableName), objCn);
                        // ExecuteScalar gives the first row's name or null when no row matches.
                        // Convert.ToString turns null into an empty string, which leaves the
                        // result false.
                        tname = Convert.ToString(await _sqlCommand.ExecuteScalarAsync());
                        _sqlCommand.Dispose();
                    }
                    if (!string.IsNullOrWhiteSpace(tname))
                    { 
                        // String.CompareTo is case-sensitive. If "events" is requested and the
                        // server's collation matches the stored table "Events", the returned
                        // "Events" differs and the result is false.
                        if (tableName.CompareTo(tname) == 0) table = true;
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures to open or query are logged and the method returns false, so an error
                // cannot be told apart from a missing table.
                _appLogs.WriteToLog(_applicationName, "DoesTableExistsInDatabase-Command: " + _sqlCommand, ex.Message, 0, "");
            }
            finally
            {
                // The command may already be disposed here. Disposing a SqlCommand a second time
                // has no effect.
                if (_sqlCommand != null)
                    _sqlCommand.Dispose();
            }

            return await Task.FromResult(table);
        }

        /// <summary>
        /// Quotes()
        /// Converts a variable or object to a quoted string that is safe for SQL Server
        /// </summary>
        /// <param name="varData"></param>
        /// <returns>string</returns>
        public string Quotes(string varData)
        {
            // Doubles each single quote and wraps the result in quotes, so O'Brien becomes
            // 'O''Brien'. A null argument throws NullReferenceException at Replace.
            return string.Format("{0}{1}{2}", "'", varData.Replace("'", "''"), "'");
        }

        /// <summary>
        /// ExecuteQueryAsync()
        /// Execute an SQL query to execute an event 
        /// </summary>
        /// <param name="_connection"></param>
        /// <param name="sqlQuery"></param>
        /// <returns>Task</returns>
        public async Task ExecuteQueryAsync(SqlConnection _connection, string sqlQuery)
        {
            try
            {
                // The command is stored in the shared field. The using block disposes it at the
                // end, and the finally block disposes it again, which has no further effect.
                using (_sqlCommand = new SqlCommand())
                {
                    // An empty or whitespace query does nothing: the connection is not opened and
                    // no error is logged.
                    if (!string.IsNullOrWhiteSpace(sqlQuery))
                    {
                        _sqlCommand.CommandText = sqlQuery;
                        _sqlCommand.Connection = _connection;
                        // A CommandTimeout of 0 lets the statement run with no time limit, as the
                        // long CREATE TABLE and data statements may need.
                        _sqlCommand.CommandTimeout = 0;

                        // The connection is opened if needed and left open after the statement
                        // runs.
                        if (_connection.State != ConnectionState.Open)
                        {
                            await _connection.OpenAsync();
                        }

                        // Execution errors are logged here without the query text. Errors from
                        // opening the connection reach the outer catch, which appends the query.
                        // Neither rethrows, so callers cannot detect that the statement failed.
                        try
                        {
                            await _sqlCommand.ExecuteNonQueryAsync();
                        }
                        catch (Exception ex)
                        {
                            _appLogs.WriteToLog(_applicationName, "ExecuteQuery", ex.Message, 0, "");
                        }
                        _sqlCommand.CommandText = string.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_applicationName, "ExecuteQuery()", ex.Message + "-" + sqlQuery, 0, "");
            }
            finally
            {
                if (_sqlCommand != null)
                {
                    _sqlCommand.Dispose();
                }
            }
        }

        /// <summary>
        /// CloseSqlConnection()
        /// Close the SQL connection
        /// </summary>
        /// <param name="objCn"></param>
        public void CloseSqlConnection(SqlConnection objCn)
        {
            if (objCn != null)
            {
                // Only an open connection is closed and disposed. A connection that is already
                // closed is left undisposed.
                if (objCn.State == ConnectionState.Open)
                {
                    objCn.Close();
                    objCn.Dispose();
                    // Clearing the parameter only affects this method's local copy. The caller's
                    // variable still refers to the disposed connection.
                    objCn = null;
                }
            }
        }

        /// <summary>
        /// GetAllColumnsNamesFromTableAsync()
        /// Get the column names of a particular table
        /// </summary>
        /// <param name="objCn"></param>
        /// <param name="mstrTableName"></param>
        /// <returns>List of strings</returns>
        public async Task<List<string>> GetAllColumnsNamesFromTableAsync(SqlConnection objCn, string mstrTableName)
        {
            SqlCommand objCommand = null;
            SqlDataReader sqlRead = null;
            // The field is reset before any check, so each failure path returns an empty list, as
            // noted at the return below.
            _columnNames = new List<string>();
            try
            {
                if (objCn != null)
                {
                    // This method does not open the connection. A closed connection, such as one
                    // just used by BulkCopy_InsertAsync or GetEventIDAsync, yields an empty list.
                    if (objCn.State == ConnectionState.Open)
                    {
                        // Matches on TABLE_NAME only, with no schema filter. Tables of the same
                        // name in several schemas contribute all of their columns.
                        objCommand = new SqlCommand("SELECT COLUMN_NAME FROM information_schema.columns" +
                       " WHERE TABLE_NAME=" + Quotes(mstrTableName), objCn);

                        sqlRead = await objCommand.ExecuteReaderAsync();

                        using (sqlRead)
                        {
                            // Each row read adds one column name, in the order the server returns
                            // them.
                            while (sqlRead.Read())
                            {
                                _columnNames.Add(sqlRead[0].ToString());
                            }
                            objCommand.Dispose();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_applicationName, "GetAllColumnsNamesFromTable", ex.Message, 0, "");
            }
            finally
            {
                // The reader, the command and the caller's connection are all closed here, so the
                // connection must be reopened before further use.
                if (sqlRead != null)
                {
                    sqlRead.Close();
                    sqlRead = null;
                }
                if (objCommand != null)
                    objCommand.Dispose();
                if (objCn != null && objCn.State == ConnectionState.Open)
                {
                    objCn.Close();
                }
            }

            // The list is kept in a field and reset at the start of each call. If the connection
            // was null or not open, or the query failed before reading, this returns an empty
            // list.
            return await Task.FromResult(_columnNames);
        }

        /// <summary>
        /// GetTableName()
        /// Create the table name along with the domain and system names and return them in a list
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="mstrDomainName"></param>
        /// <param name="mstrHostName"></param>
        /// <returns>List of strings</returns>
        public async Task<List<string>> GetTableName(string tableName, string mstrDomainName, string mstrHostName)
        {
            // Returns two names built by plain concatenation. "Events", "CORP" and "PC01" give
            // ["EventsGeneralCORPPC01", "EventsCORPPC01"]. Index 0 always carries the "General"
            // infix, and index 1 never does. Null parts are formatted as empty text.
            List<string> list = new List<string>();
            list.Add(string.Format("{0}{1}{2}", tableName + "General", mstrDomainName, mstrHostName));
            list.Add(string.Format("{0}{1}{2}", tableName, mstrDomainName, mstrHostName));

            return await Task.FromResult(list);
        }

        /// <summary>
        /// BulkCopy_InsertAsync()
        /// Insert bulk events to SQL server
        /// </summary>
        /// <param name="_connection"></param>
        /// <param name="SqlDestinationTable"></param>
        /// <param name="sourceDataTable"></param>
        /// <returns>Task</returns>
        internal async Task<bool> BulkCopy_InsertAsync(SqlConnection _connection, string SqlDestinationTable, DataTable sourceDataTable)
        {
            // The timing covers opening, copying, committing and closing, and is logged whether or
            // not the copy succeeded.
            Stopwatch watch = new Stopwatch();
            watch.Start();
            bool completed = false;

            try
            {
                // The connection is opened if needed. It is closed again in the finally block
                // whatever the outcome.
                if (_connection.State != ConnectionState.Open)
                {
                    await _connection.OpenAsync();
                }
                // The copy runs inside one transaction, so either every row of sourceDataTable is
                // committed or none are.
                using (SqlTransaction trans = _connection.BeginTransaction())
                {
                    CancellationTokenSource c_cancelToken = new CancellationTokenSource();
                    CancellationToken c_cancelTask = c_cancelToken.Token;
                    //Copy the data from app's in-memory table to the SQL Server destination table
                    using (SqlBulkCopy bulkTransaction = new SqlBulkCopy(_connection, SqlBulkCopyOptions.Default, trans))
                    {
                        //Set timeout value
                        bulkTransaction.BulkCopyTimeout = 0;
                        //Controls how many records will get sent to the database in the batch
                        bulkTransaction.BatchSize = 500;
                        //Define the target destination table name
                        bulkTransaction.DestinationTableName = SqlDestinationTable;
                        // With no ColumnMappings set, SqlBulkCopy maps source columns to
                        // destination columns by position. The DataTable's column order must
                        // therefore match the order used by CreateTableAsync or
                        // CreateGeneralTableAsync. With BatchSize 500, 1200 rows are sent as 500,
                        // 500 and 200, all within the same transaction.
                        try
                        {
                            //Copy the data from app's in-memory table to the SQL Server destination table
                            await bulkTransaction.WriteToServerAsync(sourceDataTable, c_cancelTask);
                            //Commit the transaction
                            trans.Commit();
                            completed = true;
                        }
                        catch (Exception ex)
                        {
                            // Any copy or commit error rolls back every batch sent so far and
                            // leaves completed false.
                            trans.Rollback();
                            _appLogs.WriteToLog(_applicationName, "BulkCopy_Insert", ex.Message, 0, "");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures that happen before the copy starts, such as opening the
                // connection or beginning the transaction.
                _appLogs.WriteToLog(_applicationName, "BulkCopyOfEvents_DBAsync", ex.Message, 0, "");
            }
            finally
            {
                if (_connection.State == ConnectionState.Open)
                {
                    _connection.Close();
                }
            }
            //Log the elapsed time to server's log file
            watch.Stop();
            // The elapsed time is written in milliseconds under the label
            // "EventLogCollector-BulkCopy_Insert".
            _appLogs.WriteToLog(string.Format("{0}-{1}", _applicationName, "BulkCopy_Insert"), "BulkCopy insert to database", string.Format("{0}{1}", "Time Elapsed: ", watch.Elapsed.TotalMilliseconds), 0, "");

            // True only when Commit returned without an exception.
            return await Task.FromResult(completed);
        }

        /// <summary>
        /// GetEventIDAsync()
        /// This method is used for testing, it will get the first event record ID and the last even record ID 
        /// </summary>
        /// <param name="mstrTableName"></param>
        /// <param name="objCn"></param>
        /// <returns>List</returns>
        internal async Task<List<int>> GetEventIDAsync(string mstrTableName, SqlConnection objCn)
        {
            List<int> list = new List<int>();
            SqlDataReader sqlRead;
            SqlCommand objCmd = new SqlCommand();
            int firstEvent = 0, lastEvent = 0;
            try
            {
                if (objCn != null)
                {
                    if (objCn.State != ConnectionState.Open)
                    {
                        await objCn.OpenAsync();
                    }
                    objCmd = new SqlCommand();
                    using (SqlCommand sqlCmd = objCmd)
                    {
                        //SQL query to get the first and last event from the Events table to decide about the bulk copy
                        objCmd.CommandText = "Select min([Event Record ID]) as firstEvent, max([Event Record ID]) as lastEvent from [" + mstrTableName.Replace("]", "]]") + "]";
                        objCmd.CommandTimeout = 0;
                        //Add the SQL connection object
                        objCmd.Connection = objCn;

                        // MIN and MAX with no GROUP BY return exactly one row, so the list gets
                        // two entries: first ID, then last ID. On an empty table both values are
                        // NULL, Convert.ToInt32 of DBNull throws InvalidCastException, and the
                        // catch leaves the list empty.
                        sqlRead = objCmd.ExecuteReader();
                        while (await sqlRead.ReadAsync())
                        {
                            firstEvent = Convert.ToInt32(sqlRead[0]);
                            lastEvent = Convert.ToInt32(sqlRead[1]);
                            list.Add(firstEvent);
                            list.Add(lastEvent);
                        }
                        //Close SQL connection
                        objCn.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_applicationName, "GetEventIDAsync", ex.Message, 0, "");
            }
            finally
            {
                if (objCmd != null)
                {
                    objCmd.Dispose();
                }
            }

            return await Task.FromResult(list);
        }

        /// <summary>
        /// SetAppPath()
        /// Set the path of the XML settings file
        /// </summary>
        /// <param name="appPath"></param>
        internal void SetAppPath(string appPath)
        {
            // Because _appPath is static, this sets the settings file path for every instance, not
            // just this one.
            _appPath = appPath;
        }

        /// <summary>
        /// CreateTableAsync()
        /// Create table with the given argument values
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="objCn"></param>
        /// <returns>Task</returns>
        internal async Task CreateTableAsync(string tableName, SqlConnection objCn)
        {
            try
            {
                StringBuilder objstr = new StringBuilder();
                string str1 = string.Empty, str2 = string.Empty;
                // The 24 column names, in this order, fix the column positions that the bulk copy
                // maps by ordinal.
                string[] eventModel = new string[] { "Event Record ID", "Change made by", "Workstation Name", "Logon Type", "Change Type", "Change TypeSearch", "Session Name", "Object Name", "Object Type", "Object Path",
    "Subject User Sid", "Subject User Name", "Subject Domain Name", "Target Sid", "Target User Sid", "Target User Name", "Domain Name", "Client Address", "Property Name", "Old Value", "New Value", "Process ID", "Access List", "Access Mask"};
                foreach (string val in eventModel)
                {
                    // Event Record ID is an integer, Old Value and New Value allow unlimited text,
                    // and every other column is capped at 300 characters.
                    if (val == "Event Record ID")
                    {
                        objstr.Append("[" + val + "] " + "integer, ");
                    }
                    else if (val == "Old Value" || val == "New Value")
                    {
                        objstr.Append("[" + val + "] " + "nvarchar(max), ");
                    }
                    else
                    {
                        objstr.Append("[" + val + "] " + "nvarchar(300), ");
                    }
                }
                // For "Events" this builds "CREATE TABLE [Events] ([Event Record ID] integer,
                // [Change made by] nvarchar(300), …". The ] characters in the name are doubled as
                // in GetEventIDAsync.
                str1 = "CREATE TABLE [" + tableName.Replace("]", "]]") + "] (" + objstr.ToString() + ")";
                //Create table
                await ExecuteQueryAsync(objCn, str1);
                //Log the success status to server's log file
                _appLogs.WriteToLog(_applicationName, _className, string.Format("{0}{1}{2}", "CreateTableAsync - Table Name: ", tableName, " is Created"), 0, "" );
            }
            catch (Exception ex)
            {
                // Only failures outside the query execution reach this catch, such as a null
                // tableName at Replace.
                _appLogs.WriteToLog(_applicationName, _className, string.Format("{0}{1}{2}", "CreateTableAsync - Table Name: ", tableName, ex.Message), 0, "");
            }
        }

        /// <summary>
        /// CreateGeneralTableAsync()
        /// Create table with the given argument values
        /// </summary>
        /// <param name="tblGeneral"></param>
        /// <param name="objCn"></param>
        /// <returns>Task</returns>
        internal async Task CreateGeneralTableAsync(string tblGeneral, SqlConnection objCn)
        {
            try
            {
                StringBuilder objstr = new StringBuilder();
                string str1 = string.Empty;
                // The 10 columns, in this order, are the positions the bulk copy maps by ordinal.
                // Both date columns are stored as text, not as a date type.
                string[] eventGeneralModel = new string[] { "Host Name", "Domain Name", "Event Record ID", "Event ID", "Report Generated Date", "Change made on", "Computer", "Category", "Provider Name", "Description" };
                foreach (string val in eventGeneralModel)
                    {
                        // Event Record ID is an integer, Description allows unlimited text, and
                        // every other column is capped at 300 characters.
                        if (val == "Event Record ID")
                        {
                            objstr.Append("[" + val + "] " + "integer, ");
                        }
                        else if (val == "Description")
                        {
                            objstr.Append("[" + val + "] " + "nvarchar(max), ");
                        }
                        else
                        {
                            objstr.Append("[" + val + "] " + "nvarchar(300), ");
                        }
                    }
                
                // Same construction as CreateTableAsync. "EventsGeneral" gives "CREATE TABLE
                // [EventsGeneral] ([Host Name] nvarchar(300), …".
                str1 = "CREATE TABLE [" + tblGeneral.Replace("]", "]]") + "] (" + objstr.ToString() + ")";
                //Create table
                await ExecuteQueryAsync(objCn, str1);
                //Log the success status to server's log file
                _appLogs.WriteToLog(_applicationName, _className, string.Format("{0}{1}{2}", "CreateTableAsync - Table Name: ", tblGeneral, " is Created"), 0, "");
            }
            catch (Exception ex)
            {
                // Only errors outside ExecuteQueryAsync are logged here, under the
                // "CreateGeneralTableAsync" label.
                _appLogs.WriteToLog(_applicationName, _className, string.Format("{0}{1}{2}", "CreateGeneralTableAsync - Table Name: ", tblGeneral, ex.Message), 0, "");
            }
        }
    }
}
