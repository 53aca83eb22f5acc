/*
 * Holds the data types passed between the collector's steps. A request struct carries database,
 * credential, date-range, event ID and session settings; plain record structs hold parsed event
 * fields; and a holder pairs a DataTable with its target table and database names. A helper copies
 * a password string into a SecureString, and an extension splits a sequence of event IDs into
 * fixed-size batches. ProcessQueryInfo keeps private fields behind properties, and callers fill it
 * in before passing it to ProcessEventLogQuery.CollEventsAsync.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.Eventing.Reader;
using System.Threading.Tasks;

namespace EventLogCollector
{
    /// <summary>
    /// A struct, so each assignment or argument copies every field; the event ID list and the
    /// session are references, so copies still share those objects.
    /// </summary>
    public struct ProcessQueryInfo
    {
        // Database name
        string DatabaseName;
        // Recrods Events Last Number of Days
        string NoOfDays;   
        // SQL Server instance name
        string SQLServerInstace;
        // Service Account name
        string userName;
        // Service Account password
        string password;
        // SQL Server authentication mode
        SQLServerAuthenticationModeEnum AuthenticationMode;
        // Task Information
        TaskInfo Info;
        //Collection of events identifier
        List<string> lstSettingIdsEvents;
        /// <summary>
        /// Stays null until set; the query built from this request is bound to it.
        /// </summary>
        EventLogSession sessionTask;

        /// <summary>
        /// Dates stay strings and are handed unchanged to the query builder along with DateRange.
        /// </summary>
        string startDate;
        string endDate;

        public string DbName
        {
            get { return DatabaseName; }
            set { DatabaseName = value; }
        }

        /// <summary>
        /// Backed by NoOfDays, the number of past days of events to collect, held as a string.
        /// </summary>
        public string DateRange
        {
            get { return NoOfDays; }
            set { NoOfDays = value; }
        }

        public string SqlServerName
        {
            get { return SQLServerInstace; }
            set { SQLServerInstace = value; }
        }

        public string Username
        {
            get { return userName; }
            set { userName = value; }
        }

        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        public SQLServerAuthenticationModeEnum AuthMode
        {
            get { return AuthenticationMode; }
            set { AuthenticationMode = value; }
        }

        /// <summary>
        /// Returns a copy of the TaskInfo struct, so to change one of its members, read it, change
        /// the copy and assign it back.
        /// </summary>
        public TaskInfo TaskInformtion
        {
            get { return Info; }
            set { Info = value; }
        }

        public List<string> lstEventIds
        {
            get { return lstSettingIdsEvents; }
            set { lstSettingIdsEvents = value; }
        }

        public EventLogSession SessionTask
        {
            get { return sessionTask; }
            set { sessionTask = value; }
        }

        public string StartDate
        {
            get { return startDate; }
            set { startDate = value; }
        }

        public string EndDate
        {
            get { return endDate; }
            set { endDate = value; }
        }

    }

    public struct ResetPwModel
    {
        public string TargetSid { get; set; }

        public string TargetUserName { get; set; }

        public string TargetDomainName { get; set; }

        public string SubjectUserSid { get; set; }

        public string SubjectUserName { get; set; }

        public string SubjectDomainName { get; set; }

        public int EventRecordID { get; set; }

        public string ChangeMadeBy { get; set; }

    }

    public class SecurePassword
    {
        IWriteLog objWriteLog;

        public SecurePassword()
        {
            objWriteLog = new WriteLog();
        }

        /// <summary>
        /// Returns null for a null, empty or whitespace-only password, and also when copying fails,
        /// after logging the failure; otherwise returns a new SecureString holding each character
        /// in order. The work is synchronous, and Task.FromResult only wraps the result. The caller
        /// owns the returned SecureString and is responsible for disposing it.
        /// </summary>
        public async Task<System.Security.SecureString> GetSecurePasswordAsync(string password)
        {
            string moduleName = "EventLogCollector";
            string FunctionName = "securePassword";
            System.Security.SecureString securePassword = null;
            try
            {
                if (!string.IsNullOrWhiteSpace(password))
                {
                    securePassword = new System.Security.SecureString();
                    char[] passkey = password.ToCharArray();
                    foreach (char cPassword in passkey)
                    {
                        securePassword.AppendChar(cPassword);
                    }
                    return await Task.FromResult(securePassword);
                }
            }
            catch (System.Exception ex)
            {
                objWriteLog.WriteToLog(moduleName, FunctionName + "  securePasswordAsync", ex.Message);
            }

            return null;
        }
    }

    public struct SessionModel
    {
        public int EventRecordID { get; set; }

        public string AccountName { get; set; }

        public string AccountDomain { get; set; }

        public string SessionName { get; set; }

        public string ClientAddress { get; set; }

        public string ClientName { get; set; }

        public string ChangeMadeBy { get; set; }

        public string ChangeType { get; set; }
    }

    public class ShareName
    {
        public string SharedName { set; get; }
    }

    public static class SplitEventsExtension
    {
        /// <summary>
        /// Lazily splits the source into lists of batchSize items, the last one possibly shorter:
        /// five IDs with batchSize 2 yield [a,b], [c,d], [e]. An empty source yields nothing, and a
        /// batchSize of zero or less never matches the count, so all IDs come back in one list.
        /// </summary>
        public static IEnumerable<List<string>> BatchEventIds(this IEnumerable<string> source, int batchSize)
        {
            List<string> objBatch = null;

            objBatch = new List<string>(); 

            foreach (string strEventId in source)
            {
                objBatch.Add(strEventId);

                if (objBatch.Count == batchSize)
                {
                    yield return objBatch;
                    // A new list is started because the yielded one now belongs to the caller;
                    // refilling it would change a batch the caller already holds.
                    objBatch = new List<string>();
                }
            }
            // Emits the remaining partial batch.
            if (objBatch.Count > 0)
                yield return objBatch;
        }
    }
    public class StoreEventInfo
    {
        public string tableName { get; set; }

        public string dbName { get; set; }

        public DataTable dtEvents { get; set; }
    }

    public struct SystemModel
    {
        public string HostName { get; set; }

        public string EventId { get; set; }

        public int EventRecordID { get; set; }

        public string ReportGeneratedDate { get; set; }

        public string ChangeMadeOn { get; set; }

        public string DomainName { get; set; }

        public string Computer { get; set; }

        public string Category { get; set; }

        public string ProviderName { get; set; }

        public string Description { get; set; }
    }


    public struct TaskInfo
    {
        public string DomainName { get; set; }
        public string HostName { get; set; }
        public string DomainControllerName { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string DateRange { get; set; }
        public string StartDate { get; set; }
        public string EndDate { get; set; }        
        public IEnumerable<string> lstEventId { get; set; }
    }
}
