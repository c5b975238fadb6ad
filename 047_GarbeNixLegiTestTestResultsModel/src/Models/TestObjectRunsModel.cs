/*
 * A sequence of runs plus a separate Total. Nothing ties Total to the length of the sequence.
 */
using System.Collections.Generic;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectRunsModel
    {
        public IEnumerable<ITestObjectRun> TestObjectRuns { get; set; }

        public long Total { get; set; }
    }
}
