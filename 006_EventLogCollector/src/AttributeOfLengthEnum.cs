/*
 * Gives each supported attribute length an ordinal code, 1 for length 7 through 9 for length 2048,
 * and -1 for any other length.
 */
namespace EventLogCollector
{
    public enum AttributeOfLengthEnum
    {
        AttributeOfLengthUnknown = -1,
        AttributeOfLength7 = 1,
        AttributeOfLength16 = 2,
        AttributeOfLength40 = 3,
        AttributeOfLength65 = 4,
        AttributeOfLength128 = 5,
        AttributeOfLength256 = 6,
        AttributeOfLength1024 = 7,
        AttributeOfLength1123 = 8,
        AttributeOfLength2048 = 9
    }
}
