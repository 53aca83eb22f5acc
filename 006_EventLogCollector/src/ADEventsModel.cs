/*
 * Defines a flat data record with public getters and setters and no logic of its own. Every
 * property is a string except EventRecordID, which is an int.
 */
namespace EventLogCollector
{
    /// <summary>
    /// There is no constructor and there are no checks, so callers set only the values they have.
    /// Any string property left unset reads as null.
    /// </summary>
    public class ADEventsModel
    {
        public string HostName { get; set; }

        public string EventId { get; set; }

        /// <summary>
        /// As an int, this reads as zero when unset, so an unset record ID cannot be told apart
        /// from a real zero.
        /// </summary>
        public int EventRecordID { get; set; }

        public string ReportGeneratedDate { get; set; }

        public string ChangeMadeOn { get; set; }

        public string ChangeMadeBy { get; set; }

        public string WorkstationName { get; set; }

        public string LogonType { get; set; }

        public string ChangeType { get; set; }

        public string ChangeTypeSearch { get; set; }

        public string SessionName { get; set; }

        public string ObjectName { get; set; }

        public string ObjectType { get; set; }

        public string ObjectPath { get; set; }

        public string SubjectUserSid { get; set; }

        public string SubjectUserName { get; set; }

        public string SubjectDomainName { get; set; }

        public string TargetSid { get; set; }

        public string TargetUserSid { get; set; }

        public string TargetUserName { get; set; }

        public string DomainName { get; set; }

        public string ClientAddress { get; set; }

        public string Computer { get; set; }

        public string PropertyName { get; set; }

        public string OldValue { get; set; }

        public string NewValue { get; set; }

        public string Category { get; set; }

        public string ProviderName { get; set; }

        public string ProcessID { get; set; }

        public string UserPrincipalName { get; set; }

        public string Description { get; set; }
    }
}
