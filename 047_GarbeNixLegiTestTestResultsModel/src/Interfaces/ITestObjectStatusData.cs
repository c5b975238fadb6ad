/*
 * Holds integer counts of tests, in total and by outcome: passed, failed, skipped, inconclusive
 * and suppressed.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectStatusData
    {
        int NumberOfTests { get; set; }

        int Passed { get; set; }

        int Failed { get; set; }

        int Skipped { get; set; }

        int Inconclusive { get; set; }

        int Suppressed { get; set; }
    }
}
