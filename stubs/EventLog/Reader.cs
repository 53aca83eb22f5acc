// Stand-in for the Windows event log reader (System.Diagnostics.Eventing.Reader), which Mono's System.Core lacks:
// only the types and members that 006, 007, 011 and 013 call. A session's Security log is the Samba DC's JSON
// audit log, turned into Windows Security events by SecurityLog.cs; other logs are not found.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Principal;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Linq;

namespace System.Diagnostics.Eventing.Reader
{
    public enum PathType { LogName = 1, FilePath = 2 }

    public enum SessionAuthentication { Default = 0, Negotiate = 1, Kerberos = 2, Ntlm = 3 }

    public class EventLogException : Exception
    {
        public EventLogException() { }
        public EventLogException(string message) : base(message) { }
        public EventLogException(string message, Exception innerException) : base(message, innerException) { }
    }

    public class EventLogNotFoundException : EventLogException
    {
        public EventLogNotFoundException(string message) : base(message) { }
    }

    /// <summary>
    /// A connection to a computer's event logs: here the domain controller's directory, reached over LDAP.
    /// The credentials are checked with a bind when the session is first used, as Windows checks them
    /// when a query or subscription first reaches the computer.
    /// </summary>
    public class EventLogSession : IDisposable
    {
        internal readonly SecurityLog Log;

        public EventLogSession() : this("localhost") { }

        public EventLogSession(string path)
        {
            Log = new SecurityLog(path, null, null);
        }

        public EventLogSession(string path, string domain, string user, SecureString password, SessionAuthentication logOnType)
        {
            string text = null;
            if (password != null)
            {
                IntPtr p = Marshal.SecureStringToGlobalAllocUnicode(password);
                try { text = Marshal.PtrToStringUni(p); } finally { Marshal.ZeroFreeGlobalAllocUnicode(p); }
            }
            // bound as user@domain, which the DC takes for the DNS and the NetBIOS name of the domain alike
            Log = new SecurityLog(path, string.IsNullOrEmpty(domain) ? user : user + "@" + domain, text ?? string.Empty);
        }

        public void Dispose() { Log.Dispose(); }
    }

    public class EventLogQuery
    {
        public EventLogQuery(string path, PathType pathType) : this(path, pathType, null) { }

        public EventLogQuery(string path, PathType pathType, string query)
        {
            Path = path;
            ThePathType = pathType;
            Query = query;
        }

        internal string Path;
        internal PathType ThePathType;
        internal string Query;
        public EventLogSession Session { get; set; }
        public bool TolerateQueryErrors { get; set; }

        /// <summary>
        /// The log the query reads; only the Security log of a path given as a log name is kept.
        /// </summary>
        internal SecurityLog Open()
        {
            if (ThePathType != PathType.LogName || !string.Equals(Path, "Security", StringComparison.OrdinalIgnoreCase))
                throw new EventLogNotFoundException("The specified channel could not be found.");
            SecurityLog log = (Session ?? new EventLogSession()).Log;
            log.Check();
            return log;
        }

        /// <summary>
        /// The XPath forms the product builds: EventID=n joined by "or", TimeCreated[timediff(@SystemTime) &lt;= ms]
        /// and TimeCreated[@SystemTime&gt;='utc' and @SystemTime&lt;='utc'], bare or inside a QueryList.
        /// </summary>
        internal bool Matches(EventRecord record)
        {
            string select = Query ?? string.Empty;
            if (select.TrimStart().StartsWith("<"))
                select = string.Join(" ", XElement.Parse(select).Descendants("Select").Select(s => s.Value));
            var ids = Regex.Matches(select, @"EventID\s*=\s*'?(\d+)").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToList();
            if (ids.Count > 0 && !ids.Contains(record.Id))
                return false;
            DateTime created = record.TimeCreated.Value.ToUniversalTime();
            Match age = Regex.Match(select, @"timediff\(@SystemTime\)\s*<=\s*(\d+)");
            if (age.Success && (DateTime.UtcNow - created).TotalMilliseconds > double.Parse(age.Groups[1].Value))
                return false;
            Match from = Regex.Match(select, @"@SystemTime\s*>=\s*'([^']+)'"), to = Regex.Match(select, @"@SystemTime\s*<=\s*'([^']+)'");
            if (from.Success && created < DateTime.Parse(from.Groups[1].Value).ToUniversalTime())
                return false;
            if (to.Success && created > DateTime.Parse(to.Groups[1].Value).ToUniversalTime())
                return false;
            return true;
        }
    }

    /// <summary>The place of an event in its log: events after it are read next.</summary>
    [Serializable]
    public class EventBookmark
    {
        internal readonly long RecordId;
        internal EventBookmark(long recordId) { RecordId = recordId; }
    }

    public class EventProperty
    {
        internal EventProperty(object value) { Value = value; }
        public object Value { get; }
    }

    /// <summary>
    /// One Security event: its data fields in the order Windows documents for its ID (Properties, ToXml) and the
    /// system fields of the Security-Auditing provider.
    /// </summary>
    public class EventRecord : IDisposable
    {
        internal string Title;
        internal string[] Names;

        public int Id { get; internal set; }
        public long? RecordId { get; internal set; }
        public DateTime? TimeCreated { get; internal set; }
        public string ProviderName { get { return "Microsoft-Windows-Security-Auditing"; } }
        public string LogName { get { return "Security"; } }
        public string TaskDisplayName { get; internal set; }
        public string LevelDisplayName { get { return "Information"; } }
        public string OpcodeDisplayName { get { return "Info"; } }
        public IEnumerable<string> KeywordsDisplayNames { get { return new[] { "Audit Success" }; } }
        public string MachineName { get; internal set; }
        /// <summary>Security events carry no user of their own: the acting account is in their data.</summary>
        public SecurityIdentifier UserId { get { return null; } }
        public IList<EventProperty> Properties { get; internal set; }
        public EventBookmark Bookmark { get { return new EventBookmark(RecordId.Value); } }

        public string FormatDescription()
        {
            var text = new StringBuilder(Title).Append("\r\n");
            for (int i = 0; i < Names.Length; i++)
                text.Append("\r\n").Append(Names[i]).Append(":\t").Append(Properties[i].Value);
            return text.ToString();
        }

        public string ToXml()
        {
            XNamespace ns = "http://schemas.microsoft.com/win/2004/08/events/event";
            return new XElement(ns + "Event",
                new XElement(ns + "System",
                    new XElement(ns + "Provider", new XAttribute("Name", ProviderName)),
                    new XElement(ns + "EventID", Id),
                    new XElement(ns + "Task", TaskDisplayName),
                    new XElement(ns + "Keywords", "0x8020000000000000"),
                    new XElement(ns + "TimeCreated", new XAttribute("SystemTime", TimeCreated.Value.ToUniversalTime().ToString("o"))),
                    new XElement(ns + "EventRecordID", RecordId),
                    new XElement(ns + "Channel", LogName),
                    new XElement(ns + "Computer", MachineName)),
                new XElement(ns + "EventData", Names.Select((n, i) => new XElement(ns + "Data", new XAttribute("Name", n), Properties[i].Value)))).ToString(SaveOptions.DisableFormatting);
        }

        public void Dispose() { }
    }

    /// <summary>Reads the events of a query that are in the log now, oldest first.</summary>
    public class EventLogReader : IDisposable
    {
        private readonly Queue<EventRecord> events;

        public EventLogReader(EventLogQuery eventQuery)
        {
            events = new Queue<EventRecord>(eventQuery.Open().Read(0).Where(eventQuery.Matches));
        }

        public EventRecord ReadEvent() { return events.Count > 0 ? events.Dequeue() : null; }

        public void Dispose() { }
    }

    public sealed class EventRecordWrittenEventArgs : EventArgs
    {
        internal EventRecordWrittenEventArgs(EventRecord record, Exception exception) { EventRecord = record; EventException = exception; }
        public EventRecord EventRecord { get; }
        public Exception EventException { get; }
    }

    /// <summary>
    /// Raises EventRecordWritten for each event of the query as it is written: after the bookmark when one is
    /// given, else from the oldest event when readExistingEvents, else from those written after Enabled.
    /// </summary>
    public class EventLogWatcher : IDisposable
    {
        private readonly EventLogQuery query;
        private readonly EventBookmark bookmark;
        private readonly bool readExisting;
        private Thread thread;
        private volatile bool running;

        public event EventHandler<EventRecordWrittenEventArgs> EventRecordWritten;

        public EventLogWatcher(EventLogQuery eventQuery) : this(eventQuery, null, false) { }
        public EventLogWatcher(EventLogQuery eventQuery, EventBookmark bookmark) : this(eventQuery, bookmark, false) { }

        public EventLogWatcher(EventLogQuery eventQuery, EventBookmark bookmark, bool readExistingEvents)
        {
            query = eventQuery;
            this.bookmark = bookmark;
            readExisting = readExistingEvents;
        }

        public bool Enabled
        {
            get { return running; }
            set
            {
                if (value == running) return;
                if (!value)
                {
                    running = false;
                    if (thread != Thread.CurrentThread) thread.Join();
                    return;
                }
                SecurityLog log = query.Open();
                long after = bookmark != null ? bookmark.RecordId : readExisting ? 0 : log.End();
                running = true;
                thread = new Thread(() => Watch(log, after)) { IsBackground = true };
                thread.Start();
            }
        }

        private void Watch(SecurityLog log, long after)
        {
            while (running)
            {
                try
                {
                    foreach (EventRecord record in log.Read(after))
                    {
                        after = record.RecordId.Value;
                        if (running && query.Matches(record))
                            EventRecordWritten?.Invoke(this, new EventRecordWrittenEventArgs(record, null));
                    }
                }
                catch (Exception ex)
                {
                    EventRecordWritten?.Invoke(this, new EventRecordWrittenEventArgs(null, ex));
                }
                for (int i = 0; i < 5 && running; i++)
                    Thread.Sleep(100);
            }
        }

        public void Dispose() { Enabled = false; }
    }
}
