/*
 * Stores a DataTable of collected event rows in a SQL Server table and creates that table first
 * when it is missing. BindEvents_DBAsync opens a connection through DatabaseOperations and builds
 * a CREATE TABLE statement from the DataTable's column names. It checks whether the table exists,
 * creates it when needed, and then bulk-copies all rows. The connection is closed in finally, and
 * errors are logged and reported as a false result.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;
using System.Linq;
using System.Threading.Tasks;
namespace EventLogCollector
{
    public class BindEventsDb
    {
        private IWriteLog _appLogs;
        public BindEventsDb()
        {
            this._appLogs = new WriteLog();
        }


        /// <summary>
        /// BindEvents_DB
        /// </summary>
        internal async Task<bool> BindEvents_DBAsync(DataTable dt, string db_Name, string tableName)
        {
            string name = string.Empty;
            string tablename = string.Empty;
            name = db_Name;
            tablename = tableName;
            Stopwatch stopwatch = new Stopwatch();
            bool blStatus = false;
            DatabaseOperations _objDbOperaitons = new DatabaseOperations();
            string strClassName = "EventLogCollector";
            string strMethodName = "BindEvents_DB";
            StringBuilder sb = new StringBuilder();
            DBEntities dBEntities1 = default(DBEntities);
            SqlConnection sqlCon = await _objDbOperaitons.OpenSqlConnection(name);
            try
            {
                // With a null connection all work is skipped and the method returns false.
                if (null != sqlCon)
                {
                    string[] stringsArray;
                    string _status;

                    dBEntities1.mstrTableName = tablename;


                    // Column names are taken in the DataTable's column order, which becomes the
                    // column order of a newly created table.
                    stringsArray = (from DataColumn dtColumn
                                       in dt.Columns
                                    select dtColumn.ColumnName).ToArray();

                    foreach (String Val in stringsArray)
                    {
                        _status = Val;
                        // Type mapping: "Event Record ID" becomes integer, the three free-text
                        // columns become nvarchar(max), and every other column becomes
                        // nvarchar(300). For example, columns "Event Record ID", "Description" and
                        // "Source" produce "[Event Record ID] integer, [Description]
                        // nvarchar(max), [Source] nvarchar(300), ", and every definition ends with
                        // ", ".
                        if (_status == "Event Record ID")
                        {
                            sb.Append("[" + _status + "] integer, ");
                        }
                        else if (_status == "Old Value" || _status == "New Value" || _status == "Description")
                        {
                            sb.Append("[" + _status + "] nvarchar(max), ");
                        }
                        else
                        {
                            sb.Append("[" + _status + "] nvarchar(300), ");
                        }
                    }
                    DBEntities dBEntities2 = dBEntities1;
                    dBEntities1.mstrCreateQuery = "CREATE TABLE [" + dBEntities2.mstrTableName + "] (" + sb.ToString() + ")";
                    // An existing table is reused as it is, so its schema is not compared with or
                    // adjusted to the DataTable's columns here.
                    if (await _objDbOperaitons.DoesTableExistsInDatabaseAsync(dBEntities2.mstrTableName, sqlCon) == false)
                    {
                        await _objDbOperaitons.ExecuteQueryAsync(sqlCon, dBEntities1.mstrCreateQuery);
                    }
                    this._appLogs.WriteToLog(strClassName, strMethodName, "StoreEvents_DBAsync - Table Name: " + dBEntities2.mstrTableName + " is Created", 0, "");

                    // The bulk copy result becomes the method's return value.
                    blStatus = await _objDbOperaitons.BulkCopy_InsertAsync(sqlCon, dBEntities2.mstrTableName, dt);
                }
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(strClassName + "-" + strMethodName, "StoreEvents_DBAsync", ex.Message, 0,"");
            }
            finally
            {
                if (sqlCon.State == ConnectionState.Open)
                {
                    sqlCon.Close();
                }
            }
            return await Task.FromResult(blStatus);

        }
    }
}
