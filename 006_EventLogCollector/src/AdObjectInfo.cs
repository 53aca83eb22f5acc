/*
 * Groups a TaskInfo, an AdEventInfo, a string array, a database name and an event ID.
 */
namespace EventLogCollector
{
    public class AdObjectInfo
    {
        public TaskInfo TaskInfo { get; set; }

        public AdEventInfo AdEventDetails { get; set; }

        public string[] DefaultNamingContextSid { get; set; }

        public string DbName { get; set; }

        public string EventId { get; set; }
    }
}
