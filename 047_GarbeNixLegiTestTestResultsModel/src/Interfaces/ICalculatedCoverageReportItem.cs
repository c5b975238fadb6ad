/*
 * A coverage report item that also holds its calculated totals and its per-node coverage tree.
 */
using GarbeNix.LegiTest.TestResults.Models.Helper;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ICalculatedCoverageReportItem : ICoverageReportItem
    {
        ICoverageStateTree CoverageStateTree { get; set; }
     
        ICoverageState CoverageState { get; set; }
    }
}
