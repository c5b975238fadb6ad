/*
 * Counts of tests in total and by outcome: passed, failed, skipped, inconclusive and suppressed.
 * Nothing checks that the outcomes add up to NumberOfTests.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectStatusData : ITestObjectStatusData
    {
        public int NumberOfTests { get; set; }

        public int Passed { get; set; }

        public int Failed { get; set; }

        public int Skipped { get; set; }
        
        public int Inconclusive { get; set; }

        public int Suppressed { get; set; }
    }
}
