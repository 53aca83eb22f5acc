/*
 * Classifies an audited change as added, modified or deleted, with -1 for unknown.
 */
namespace EventLogCollector
{
    public enum ChangeAuditingTypeEnum
    {
        Unknown = -1,
        Added = 1,
        Modified = 2,
        Deleted = 3
    }
}
