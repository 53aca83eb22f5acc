/*
 * Declares how event ID strings are split into list batches of a caller-given size.
 */
using System.Collections.Generic;

namespace EventLogCollector
{
    public interface ISplitEventIds
    {
        IEnumerable<List<string>> BatchEventIds(IEnumerable<string> source, int batchSize);
    }
}
