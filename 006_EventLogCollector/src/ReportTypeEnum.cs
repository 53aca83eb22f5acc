/*
 * Numbers the report kinds, covering logon, password, terminal service, directory objects and
 * their permissions.
 */
namespace EventLogCollector
{
    public enum ReportTypeEnum
    {
        ERLogonLogoff = 1,
        ERPassword = 2,
        ERTerminalService = 3,
        ERComputer = 4,
        ERContact = 5,
        ERDomain = 6,
        ERGroup = 7,
        ERGPO = 8,
        EROUs = 9,
        ERUser = 10,
        /// <summary>
        /// Values 11 to 17 are the permission reports for the object kinds at 4 to 10, in the same
        /// order.
        /// </summary>
        ERCompPermission = 11,
        ERContactPermission = 12,
        ERDomainPermission = 13,
        ERGroupPermission = 14,
        ERGPOPermission = 15,
        EROUPermission = 16,
        ERUserPermission = 17
    }
}
