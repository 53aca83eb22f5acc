/*
 * Carries one record of an operation on an object as a struct of settable properties with no
 * logic. AccessList and AccessMask are stored as strings, not numbers.
 */
namespace EventLogCollector
{
    public struct OperationObjModel
    {
        /// <summary>
        /// Stays 0 until assigned.
        /// </summary>
        public int EventRecordID { get; set; }
        public string SubjectUserSid { get; set; }
        public string SubjectUserName { get; set; }
        public string SubjectDomainName { get; set; }
        public string ChangeMadeBy { get; set; }
        public string ObjectType { get; set; }
        public string ObjectName { get; set; }
        public string OperationType { get; set; }
        public string AccessList { get; set; }
        public string AccessMask { get; set; }
        public string ChangeType { get; set; }
    }
}
