/*
 * Links a read-only run id and object id to a settable list of message ids.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectRecord
    {
        long RunId { get; }

        long ObjectId { get; }

        List<long> MessageIds { get; set; }
    }
}
