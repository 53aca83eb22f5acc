/*
 * Carries one object-change record as a struct of settable properties with no logic of its own.
 * Because it is a value type, assigning or passing it copies every property, so edits to a copy
 * leave the original unchanged.
 */
namespace EventLogCollector
{
    public struct ObjectModifyModel
    {
        public string SubjectUserSid { get; set; }
        public string SubjectUserName { get; set; }
        public string SubjectDomainName { get; set; }
        public int EventRecordID { get; set; }
        public string ChangeMadeBy { get; set; }
        public string DSType { get; set; }
        public string ObjectDN { get; set; }
        public string ObjectClass { get; set; }
        public string AttributeLDAPDisplayName { get; set; }
        public string AttributeValue { get; set; }
        public string OperationType { get; set; }
        public string NewValue { get; set; }
        public string OldValue { get; set; }
        /// <summary>
        /// Kept as a typed enum beside the string ChangeType; an unset instance holds the enum's
        /// zero value.
        /// </summary>
        public ChangeAuditingTypeEnum ChangeTypeSearch { get; set; }
        public string ChangeType { get; set; }
        public string ObjectName { get; set; }
    }
}
