/*
 * Collects auditing data from remote machines through TPL Dataflow blocks held in one
 * BufferBridgeActionBlock. CollectAuditingDataAsync hands that block the SQL Server settings and
 * posts each TaskInfo into its _bufferTask. It then completes the buffer and waits for both
 * _bufferTask and _actionTaskCollect to finish. CollectQueryAsync handles one TaskInfo: it opens a
 * remote EventLogSession, splits the task's event IDs into batches, and posts one ProcessQueryInfo
 * per batch into _bufferEventIds before completing and awaiting that second stage. Exceptions are
 * caught inside these methods, and most are written to _appLogs. Two shared stopwatches time the
 * whole run and the event-ID batches.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Eventing.Reader;
using System.Threading.Tasks;
using Microsoft.Win32.SafeHandles;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading.Tasks.Dataflow;
namespace EventLogCollector
{
    public class CollectAuditingData : IDisposable
    {
        /// <summary>
        /// _moduleName and _className are joined into the source text of every log entry. _dbName
        /// goes both to the action block and to each ProcessQueryInfo.
        /// </summary>
        public string _moduleName = "EventLogCollector", _className = "CollectAuditingData", _dbName;        
        public IWriteLog _appLogs;
        /// <summary>
        /// Only this constructor creates the WriteLog logger. It also stores the SQL connection
        /// settings that both pipeline stages later read through the properties.
        /// </summary>
        public CollectAuditingData(string sqlServerName, SQLServerAuthenticationModeEnum authenticationMode, string sqlUserName, string sqlPasswrd, string errorLogPath, string dataBaseName)
        {
            _appLogs = new WriteLog();
            SQLServerName = sqlServerName;
            AuthenticationMode = authenticationMode;
            SQLUserName = sqlUserName;
            SQLPassWord = sqlPasswrd;
            ErrorLogPath = errorLogPath;
            _dbName = dataBaseName;
        }
        /// <summary>
        /// With this constructor, _appLogs stays null and the settings keep their field defaults
        /// unless a caller assigns them, since _appLogs and all but ErrorLogPath are publicly
        /// writable.
        /// </summary>
        public CollectAuditingData()
        {
        }

        #region IDisposable Support   
        /// <summary>
        /// The handle wraps IntPtr.Zero with ownsHandle set to true. The protected Dispose releases
        /// it.
        /// </summary>
        SafeHandle safeHandle = new SafeFileHandle(IntPtr.Zero, true);
        Stopwatch stopWatch = new Stopwatch();
        /// <summary>
        /// innerStopWatch is restarted on each CollectQueryAsync call but never reset.
        /// Stopwatch.Start resumes counting, so the elapsed time logged by WaitAllEventId adds up
        /// across calls.
        /// </summary>
        Stopwatch innerStopWatch = new Stopwatch();
        #region Member Variables
        private String sqlServerName = string.Empty;
        private SQLServerAuthenticationModeEnum authenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL;
        private string sqlUserName = string.Empty;
        private String sqlPassWord = string.Empty;
        /// <summary>
        /// The field is static, so setting it through any instance's constructor changes
        /// ErrorLogPath for every instance.
        /// </summary>
        private static string errorLogPath = string.Empty;
        #endregion
        #region Public Properties

        public String SQLServerName
        {
            get
            {
                return sqlServerName;
            }
            set
            {
                sqlServerName = value;
            }
        }

        public SQLServerAuthenticationModeEnum AuthenticationMode
        {
            get
            {
                return authenticationMode;
            }
            set
            {
                authenticationMode = value;
            }
        }

        public string SQLUserName
        {
            get
            {
                return sqlUserName;
            }
            set
            {
                sqlUserName = value;
            }
        }

        public String SQLPassWord
        {
            get
            {
                return sqlPassWord;
            }
            set
            {
                sqlPassWord = value;
            }
        }

        public static string ErrorLogPath
        {
            get
            {
                return errorLogPath;
            }
            private set
            {
                errorLogPath = value;
            }
        }

        #endregion
        /// <summary>
        /// One block instance serves both stages. The outer stage uses _bufferTask and
        /// _actionTaskCollect, and the per-machine stage uses _bufferEventIds and _actionEventIds.
        /// </summary>
        BufferBridgeActionBlock objectActionBlock = new BufferBridgeActionBlock();
        
        public async Task CollectAuditingDataAsync(List<TaskInfo> objTaskInfo)
        {
            try
            {                
                stopWatch.Start();                                
                // The block is given the connection settings before any TaskInfo is sent.
                objectActionBlock.GetBufferActionBridge(SQLServerName, AuthenticationMode, SQLUserName, SQLPassWord, ErrorLogPath, _dbName);
                foreach (var info in objTaskInfo)
                {
                    try
                    {
                        // A failed send is logged and the loop goes on to the next TaskInfo, so
                        // one bad item does not stop the rest.
                        await objectActionBlock._bufferTask.SendAsync(info);
                    }
                    catch (Exception ex)
                    {                        
                        _appLogs.WriteToLog(_moduleName, _className + "  StartEventCollectionForDCs", ex.Message, 00, "");
                    }
                }
                // WaitAll runs only after every item has been offered, because completing the
                // buffer first would make later sends be declined.
                await WaitAll().ConfigureAwait(false);                
            }
            catch (Exception)
            {

            }
        }

        private async Task WaitAll()
        {
            try
            {
                // Complete marks the buffer as taking no more items. Its Completion task can
                // finish only after this call and after the items it holds are passed on.
                objectActionBlock._bufferTask.Complete();
                await Task.WhenAll(objectActionBlock._bufferTask.Completion, objectActionBlock._actionTaskCollect.Completion).ConfigureAwait(false);
                stopWatch.Stop();
                // Elapsed time is logged as unpadded Hours:Minutes:Seconds, so a run of 1 h 5 min
                // 3 s appears as "1:5:3".
                _appLogs.WriteToLog(_moduleName + "-" + _className, "Task Completed", "Time Elapsed: " + stopWatch.Elapsed.Hours + ":" + stopWatch.Elapsed.Minutes + ":" + stopWatch.Elapsed.Seconds, 00, "");
            }
            catch (Exception ex)
            {                
                _appLogs.WriteToLog(_moduleName, _className + "  WaitAll", ex.Message, 00, "");
            }
        }

        public async Task CollectQueryAsync(TaskInfo info)
        {
            // If GetRemoteSessionAsync throws, sessionTask stays null, so the null check below
            // skips this machine.
            EventLogSession sessionTask = null;
            try
            {
                Audit objAudit = new Audit();
                try
                {
                    sessionTask = await objAudit.GetRemoteSessionAsync(info.HostName, info.DomainName, info.UserName, info.Password);
                }
                catch (Exception ex)
                {                    
                    _appLogs.WriteToLog(_moduleName + "-" + _className, "RemoteMachine-" + info.HostName, ex.Message, 00, "");

                }
                // This is false when GetRemoteSessionAsync throws or returns null; the machine is
                // then skipped.
                if (sessionTask != null)
                {
                    try
                    {
                        innerStopWatch.Start();
                        // With splitCount 22, the event IDs are grouped by BatchEventIds using
                        // that count, and each group becomes one ProcessQueryInfo.
                        int splitCount = 22;
                        objectActionBlock.GenerateEventLogQuery();
                        IEnumerable<List<string>> lstEvents = null;
                        lstEvents = info.lstEventId.BatchEventIds(splitCount);
                        await QueueEventIdBatchesAsync(lstEvents, info, sessionTask);
                        // Awaiting WaitAllEventId here makes CollectQueryAsync return only after
                        // this machine's event-ID stage has completed.
                        await WaitAllEventId().ConfigureAwait(false);                        
                    }
                    catch (Exception ex)
                    {
                        _appLogs.WriteToLog(_moduleName + "-" + _className, "SecurityEventLogQueryAsync", ex.Message, 00, "");
                    }
                }
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_moduleName + "-" + _className, "" + "CollEventsAsync ", ex.Message, 00, "");
            }
        }

        /// <summary>
        /// The outer catch rethrows, so an error raised while enumerating the batches reaches the
        /// catch in CollectQueryAsync and is logged there.
        /// </summary>
        private async Task QueueEventIdBatchesAsync(IEnumerable<List<string>> lstEvents, TaskInfo info, EventLogSession sessionTask)
        {
            try
            {
                foreach (var lstEventId in lstEvents)
                {
                    // A new ProcessQueryInfo is built for each batch. Every batch carries the same
                    // session, date range and SQL settings, and only lstEventIds differs.
                    ProcessQueryInfo processQuery = new ProcessQueryInfo
                    {
                        DbName = this._dbName,
                        SessionTask = sessionTask,
                        DateRange = info.DateRange,
                        StartDate = info.StartDate,
                        EndDate = info.EndDate,
                        SqlServerName = SQLServerName,
                        Username = SQLUserName,
                        Password = SQLPassWord,
                        AuthMode = AuthenticationMode,
                        TaskInformtion = info
                    };                        
                    try
                    {
                        processQuery.lstEventIds = lstEventId;
                        // A send that throws is logged, and the remaining batches are still
                        // queued.
                        await objectActionBlock._bufferEventIds.SendAsync(processQuery);
                    }
                    catch (Exception ex)
                    {                            
                        _appLogs.WriteToLog(_moduleName, _className + "  CollectAuditingDataAsync", ex.Message, 00, "");
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        private async Task WaitAllEventId()
        {
            try
            {
                // Completing _bufferEventIds before awaiting is required, because its Completion
                // task cannot finish while the block still accepts items.
                objectActionBlock._bufferEventIds.Complete();
                await Task.WhenAll(objectActionBlock._bufferEventIds.Completion, objectActionBlock._actionEventIds.Completion).ConfigureAwait(false);
                innerStopWatch.Stop();
                // Uses the same unpadded Hours:Minutes:Seconds format as WaitAll, taken from the
                // shared inner stopwatch.
                _appLogs.WriteToLog(_moduleName + "-" + _className, "EventIds batch Completed", "Time Elapsed: " + innerStopWatch.Elapsed.Hours + ":" + innerStopWatch.Elapsed.Minutes + ":" + innerStopWatch.Elapsed.Seconds, 00, "");
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_moduleName, _className + "  WaitAll", ex.Message, 00, "");
            }
        }

        protected virtual void Dispose(Boolean disposing)
        {
            Boolean disposedValue = false;
            if (!disposedValue)
            {
                try
                {
                    // The managed handle is released only on the explicit Dispose path, where
                    // disposing is true.
                    if (disposing)
                    {
                        if (safeHandle != null)
                        {
                            safeHandle.Dispose();
                        }
                    }
                    System.GC.SuppressFinalize(this);
                    disposedValue = true;
                }
                catch (Exception ex)
                {
                    _appLogs.WriteToLog(_moduleName, _className + "  Dispose", ex.Message, 00, "");
                }
            }
        }
        /// <summary>
        /// This is an explicit interface implementation, so it can be called only through an
        /// IDisposable reference, for example from a using statement.
        /// </summary>
        void IDisposable.Dispose()
        {
            Dispose(true);
        }
        #endregion
    }
}
