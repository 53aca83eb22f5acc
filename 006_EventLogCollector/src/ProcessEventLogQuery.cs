/*
 * Turns a ProcessQueryInfo request into an event log query and passes it, with the SQL Server
 * connection details, to the collector. CollEventsAsync gets the query text from
 * ConstructEventLogQuery and wraps it in an EventLogQuery, using the log path and path type from
 * EventLogSettings. It then logs the text with the domain controller name, binds the query to the
 * caller's session and awaits CollectEventLogs. Exceptions raised while collecting are logged, not
 * rethrown.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics.Eventing.Reader;
using System.Threading.Tasks;

namespace EventLogCollector
{
    #region --ProcessEventLogQuery Class--
    public class ProcessEventLogQuery
    {
        #region --Local Variables--
        IWriteLog objWriteLog;
        readonly string moduleName = "EventLogCollector";
        readonly string functionName = "ProcessEventLogQuery";
        #endregion

        #region --Constructor--
        public ProcessEventLogQuery()
        {
            objWriteLog = new WriteLog();
        }
        #endregion

        #region --CollectEventsAsync--
        internal async Task CollEventsAsync(ProcessQueryInfo info)
        {
            EventLogSettings query = new EventLogSettings();

            string sQuery = string.Empty;

            ConstructEventLogQuery collMachineOverviewInfoAsync = new ConstructEventLogQuery();
            CollectEventLogs evtLogsCollector = new CollectEventLogs();

            // This step and the query setup below sit outside the try, so their exceptions reach
            // the caller instead of the log.
            sQuery = await collMachineOverviewInfoAsync.SecurityEventLogQueryAsync(info.DateRange, info.lstEventIds, info.StartDate, info.EndDate);

            EventLogQuery eventsQuery = new EventLogQuery(query.LogPathName, query.PathType, sQuery);                

            objWriteLog.WriteToLog(string.Format("{0}-{1}", moduleName, functionName), "EventLogQuery: ", sQuery + "---DC Name: " + info.TaskInformtion.DomainControllerName, 0, "");

            // The caller's session decides which machine and credentials the query runs under.
            eventsQuery.Session = info.SessionTask;
            // Lets the reader return events even when part of the query fails, instead of failing
            // the whole query.
            eventsQuery.TolerateQueryErrors = true;

            try
            {
                if (eventsQuery != null)
                {
                    await evtLogsCollector.CollectEventLogsAsync(eventsQuery, info.DbName, info.SqlServerName, info.AuthMode, info.Username, info.Password, info.TaskInformtion);
                }
                else
                {
                    objWriteLog.WriteToLog(string.Format("{0}-{1}", moduleName, functionName), "EventLogSource is Empty", eventsQuery.TolerateQueryErrors.ToString(), 0, "");
                }
            }
            catch (NullReferenceException ex)
            {
                // Logs the inner exception's message when there is one, otherwise this exception's
                // own message.
                objWriteLog.WriteToLog(string.Format("{0}-{1}", moduleName, functionName), "CollEventsAsync ", (ex.InnerException ?? ex).Message, 0, "");
            }
            catch (System.Exception ex)
            {
                objWriteLog.WriteToLog(string.Format("{0}-{1}", moduleName, functionName), "CollEventsAsync ", ex.Message, 0, "");
            }
        }
        #endregion
    }
    #endregion
}
