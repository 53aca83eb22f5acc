/*
 * Carries one moved-object record as a struct of settable properties. Holding both OldObjectDN and
 * NewObjectDN lets a single value describe the whole move.
 */
namespace EventLogCollector
{
    public struct ObjectMovedModel
    {
        public string SubjectUserSid { get; set; }
        public string SubjectUserName { get; set; }
        public string SubjectDomainName { get; set; }
        /// <summary>
        /// Left unset, this is 0 and every string property is null.
        /// </summary>
        public int EventRecordID { get; set; }
        public string ChangeMadeBy { get; set; }
        public string DSType { get; set; }
        public string ObjectClass { get; set; }
        public string OldObjectDN { get; set; }
        public string NewObjectDN { get; set; }
        public string ObjectName { get; set; }
        public string ChangeType { get; set; }
    }
}
