using System.Data.SqlClient;
using System.Diagnostics.Eventing.Reader;
using System.DirectoryServices.ActiveDirectory;
using System.Threading.Tasks.Dataflow;
using System.Collections.Concurrent;
using System.DirectoryServices;
using System.Reflection.Emit;


namespace EventLogCollector
{
    #region config & Entities

    /// <summary>
    /// This class has properties to hold SQLServer Details
    /// </summary>
    public static class DBCredentials
    {
        /// <summary>
        /// Static, so one set of credentials is shared by the whole process; every caller reads
        /// whatever was assigned last.
        /// </summary>
        public static string SQLServerName { get; set; }
        public static SQLServerAuthenticationModeEnum AuthenticationMode { get; set; }
        public static string UserName { get; set; }
        public static string PassWord { get; set; }
    }
    /// <summary>
    /// This structure holds the table, domain and host details
    /// </summary>
    public struct DBEntities
    {
        /// <summary>
        /// As a struct, each assignment or parameter pass copies these values, so changing a copy
        /// leaves the original unchanged.
        /// </summary>
        public string mstrTableName { get; set; }

        public string mstrDomainName { get; set; }
        public string mstrEventsTableName { get; set; }
        public string mstrCreateQuery { get; set; }
        public string mstrHostname { get; set; }
    }

    /// <summary>
    /// This structure is used to make the transpotable object through the blocks
    /// </summary>
    public struct EventDetailInfo
    {
        /// <summary>
        /// The struct is copied at each block hand-off, but this record is a reference type, so
        /// every copy points to the same event.
        /// </summary>
        public EventRecord EvtDetail { get; set; }

        public string tblGeneral { get; set; }
        public string tblADEvents { get; set; }
        public TaskInfo taskInfo { get; set; }
        public string SQLConnectionString { get; set; }
    }

    #endregion

    #region Entity-class
    /// <summary>
    /// This class holds the EventDetails
    /// </summary>
    public class EventDetails
    {
        internal string strMessage { get; set; }
        internal string strSourceName { get; set; }
        internal string strCategory { get; set; }
        internal string strComputerName { get; set; }
    }
    /// <summary>
    /// This class stores the configurations for Eventlog extraction
    /// </summary>
    public class EventLogSettings
    {
        public string EventQuery = string.Empty;
        public string LogPathName = "Security";
        /// <summary>
        /// LogName means LogPathName is read as a log's name such as "Security", not as a file
        /// path.
        /// </summary>
        public PathType PathType = PathType.LogName;
    }

    #endregion
}
