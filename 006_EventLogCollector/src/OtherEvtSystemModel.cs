/*
 * Carries one system event record as a struct of settable properties. ChangeMadeOn and
 * ReportGeneratedDate are plain strings, so no date parsing or format check happens here.
 */
namespace EventLogCollector
{
    public struct OtherEvtSystemModel
    {
        /// <summary>
        /// A string here, whereas EventRecordID below is an int.
        /// </summary>
        public string EventId { get; set; }
        public int EventRecordID { get; set; }
        public string ProviderName { get; set; }
        public string Computer { get; set; }
        public string DomainName { get; set; }
        public string HostName { get; set; }
        public string ChangeMadeOn { get; set; }
        public string Category { get; set; }
        public string Description { get; set; }
        public string ReportGeneratedDate { get; set; }
    }
}
