/*
 * Carries one event's host, domain, IDs and creation time as plain strings.
 */
namespace EventLogCollector
{
    public class AdEventInfo
    {
        public string HostName { get; set; }

        public string DomainName { get; set; }

        public string EventId { get; set; }

        public string RecordEventId { get; set; }

        public string TimeCreated { get; set; }
    }
}
