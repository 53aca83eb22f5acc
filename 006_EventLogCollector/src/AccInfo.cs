/*
 * Pairs two string properties in a value type with no behaviour.
 */
namespace EventLogCollector
{
    public struct AccInfo
    {
        public string accountName { get; set; }

        public string accountType { get; set; }
    }
}
