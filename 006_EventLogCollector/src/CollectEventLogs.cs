/*
 * Reads the events matched by an EventLogQuery and passes them through a TPL Dataflow pipeline
 * that leads to SQL Server tables. CollectEventLogsAsync stores the server credentials on
 * DBCredentials and opens a connection. It looks up the general and ADEvents table names for the
 * task's domain and domain controller, and creates either table if it is missing. It then prepares
 * the buffer and action blocks and runs ReadEventLogRecords to push each record into the buffer;
 * only after that does CollEventsAsync complete the buffer and wait for both blocks. Errors are
 * written to IWriteLog instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.Eventing.Reader;
using System.Threading.Tasks;
using System.Threading.Tasks.Dataflow;
using System.Data.SqlClient;


namespace EventLogCollector
{
    public class CollectEventLogs
    {
        private IWriteLog _log;
        /// <summary>
        /// Module and class labels that prefix every log entry this class writes.
        /// </summary>
        public string _moduleName = "EventLogCollector";
        public string _className = "CollectEventLogs";

        /// <summary>
        /// Holds _bufferEvents, which the reader posts into and later completes, and
        /// _actionEventsCollect, whose completion marks the end of processing.
        /// </summary>
        private BufferBridgeActionBlock _bufferAndActionBlocks = new BufferBridgeActionBlock();
        private DatabaseOperations _dbQueryOperations = new DatabaseOperations();
        /// <summary>
        /// Started before the first record is read and stopped only after both dataflow blocks
        /// finish, so the logged time covers the whole pipeline.
        /// </summary>
        private Stopwatch _watch = new Stopwatch();

        public CollectEventLogs()
        {
            _log = new WriteLog();      // instantiate the class
        }

        #region CollectEventLogsAsync
        internal async Task CollectEventLogsAsync(
                                        EventLogQuery   eLogQuerySource, 
                                        string          dbName,                             // The Output Destination Database
                                        string          sqlServerName, 
                                        SQLServerAuthenticationModeEnum authenticationMode, 
                                        string          sqlUserName,
                                        string          sqlPasswrd,

                                        TaskInfo        info                                
                                                         )
        {  
            // Starts as an unopened connection rather than null, so the close check at the end
            // always has an object to inspect even when opening fails.
            SqlConnection sqlConn = new SqlConnection();

            try
            {
                #region Checking/ Creating the Destination Tables 

                #region assigning credentials values in _dbName, _sqlServerName, _sqlUName, _sqlPWord

                // These values are written on DBCredentials before the connection is opened, and
                // each call overwrites whatever an earlier call stored there.
                DBCredentials.SQLServerName = sqlServerName;
                DBCredentials.AuthenticationMode = authenticationMode;
                DBCredentials.UserName = sqlUserName;
                DBCredentials.PassWord = sqlPasswrd;

                #endregion


                #region Get Table Names and SQL Connect string

                // These stay empty if the connection comes back null or the lookup throws, and the
                // empty names are then passed along with every record.
                string tableType = string.Empty;
                string tblGeneral = string.Empty;
                string tblADEvents = string.Empty;
                string sqlConnectionString = string.Empty;

                try
                {
                    sqlConn = await _dbQueryOperations.OpenSqlConnection(dbName);

                    if (sqlConn != null)
                    {
                        sqlConnectionString = sqlConn.ConnectionString;

                        // Get ADEvents Tablename
                        tableType = "ADEvents";
                        List<string> objList = await _dbQueryOperations.GetTableName(tableType, info.DomainName, info.DomainControllerName);
                        // Index 0 is taken as the general table and index 1 as the ADEvents table;
                        // a list with fewer than two entries throws here, and the catch below logs
                        // it.
                        tblGeneral = objList[0];
                        tblADEvents = objList[1];


                        // Check if the Table EXISTS, Otherwise creates a new table
                        if (await _dbQueryOperations.DoesTableExistsInDatabaseAsync(tblGeneral, sqlConn) == false)
                        {
                            await _dbQueryOperations.CreateGeneralTableAsync(tblGeneral, sqlConn);
                        }

                        if (await _dbQueryOperations.DoesTableExistsInDatabaseAsync(tblADEvents, sqlConn) == false)
                        {
                            await _dbQueryOperations.CreateTableAsync(tblADEvents, sqlConn);
                        }
                    }
                }
                catch (Exception e)
                {
                    // The failure is only logged, so reading still goes ahead with whatever table
                    // names were set.
                    _log.WriteToLog(_moduleName, _className + "Checking Event Record Id", e.Message, 0, "");
                }

                #endregion

                #endregion


                // Sets up Buffers for Processing and Writing
                _bufferAndActionBlocks.StoringEventLogsInDPm();

                // stop watch counter
                _watch.Start();

                using (EventLogReader eventLReader = new EventLogReader(eLogQuerySource))
                {
                    Func<Task> producer = async () =>
                    {
                        await ReadEventLogRecords(eventLReader, tblADEvents, tblGeneral, info, sqlConnectionString);
                    };
                    
                    // Awaiting the producer here means every record has been offered to the buffer
                    // before CollEventsAsync completes it; a completed buffer declines any later
                    // SendAsync.
                    await Task.Run(producer);           //"Tasking" is being done procedurally

                    await CollEventsAsync().ConfigureAwait(false);
                }
            }// outer try ends

            catch (EventLogNotFoundException e)
            {
                // Raised when the queried log cannot be found; neither catch rethrows, so the
                // caller sees a normal completion.
                _log.WriteToLog(_moduleName, _className + "  CollEventsAsync", e.Message, 0, "");
            }
            catch (Exception e)
            {
                _log.WriteToLog(_moduleName, _className + "  CollEventsAsync", e.Message, 0, "");
            }

            // DB connection close
            if (sqlConn != null && sqlConn.State == System.Data.ConnectionState.Open)
            {
                sqlConn.Close();
            } 
        }// method-CollectEventLogsAsync ends
        #endregion

        /// <summary>
        /// Reads records one at a time and wraps each in an EventDetailInfo that carries the table
        /// names, task info and connection string, then awaits SendAsync into the buffer block.
        /// When the loop ends it logs how many records were handed over.
        /// </summary>
        private async Task ReadEventLogRecords(EventLogReader eventLReader,
                                               string tblADEvents,
                                               string tblGeneral,
                                               TaskInfo info,
                                               string sqlConnectionString)
        {
            try
            {
                EventRecord evtRecord = eventLReader.ReadEvent();
                // Counts records that reached the send step, e.g. three successful reads give
                // "EventRecord count: 3".
                int evtRecordCount = 0;

                while (evtRecord != null)
                {
                    EventDetailInfo evtDetailInfo = new EventDetailInfo()
                    {
                        tblGeneral = tblGeneral,
                        tblADEvents = tblADEvents,
                        taskInfo = info,
                        SQLConnectionString = sqlConnectionString
                    };

                    // A failure while handling one record is logged and the loop continues. The
                    // next ReadEvent sits inside this try, so if ReadEvent itself throws,
                    // evtRecord has already been cleared and the loop ends.
                    try     
                    {
                        evtDetailInfo.EvtDetail = evtRecord;    // assign value outside constructor to avoid crash
                        evtRecordCount++;

                        // send Eventlogs Senders to Receiving Block at this point !
                        await _bufferAndActionBlocks._bufferEvents.SendAsync(evtDetailInfo); 

                        // ReadEvent returns null once no records remain, which ends the while
                        // loop.
                        evtRecord = null;
                        evtRecord = eventLReader.ReadEvent();
                    }
                    catch (Exception e)
                    {
                        _log.WriteToLog(_moduleName, _className + "  ProcessEventRecordDetails", e.Message, 0, "");
                    }
                }
                _log.WriteToLog(_moduleName, _className + "  ProcessEventRecordDetails", "EventRecord count: " + evtRecordCount, 0, "");
            }// try ends
            catch (Exception e)
            {
                // Mainly catches a failure of the first ReadEvent, which sits outside the loop's
                // own try.
                _log.WriteToLog(_moduleName, _className + "  ProcessEventRecordDetails-outerCatch", e.Message, 0, "");
            }
        }// method- ProcessEventRecordDetailsAsync ends

        #region CollEventsAsync
        private async Task CollEventsAsync()
        {
            try
            {
                // Signals that no more records will arrive, so the buffer can finish once its
                // queued items have been taken.
                _bufferAndActionBlocks._bufferEvents.Complete();
                await Task.WhenAll(_bufferAndActionBlocks._bufferEvents.Completion,
                                   _bufferAndActionBlocks._actionEventsCollect.Completion).ConfigureAwait(false);

                //end watch counter
                _watch.Stop();
                // The components are not zero-padded, so 1 hour, 2 minutes and 5 seconds print as
                // "1:2:5"; whole days are not shown.
                _log.WriteToLog($"{_moduleName}-{_className}", 
                                $"Event Record Processing is Completed", 
                                $"Time Elapsed: {_watch.Elapsed.Hours}:{_watch.Elapsed.Minutes}:{_watch.Elapsed.Seconds}", 0, "");
            }
            catch (Exception e)
            {
                // A faulted block surfaces here through WhenAll; in that case the stopwatch is not
                // stopped and no elapsed time is logged.
                _log.WriteToLog(_moduleName, _className + "  WaitAll", e.Message, 0, "");
            }
        }///method- CollEventsAsync ends
        #endregion

    }//class CollectEventLogs ends
}
