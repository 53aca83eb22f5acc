/*
 * Says whether SQL Server sign-in uses Windows (0), SQL login (1) or is unknown (-1).
 */
namespace EventLogCollector
{
    public enum SQLServerAuthenticationModeEnum
    {
        SQLServerAuthenticationModeUnknown = -1,
        SQLServerAuthenticationModeWindows = 0,
        SQLServerAuthenticationModeSQL = 1
    }
}
