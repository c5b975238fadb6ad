/*
 * A coverage report together with items that carry calculated coverage results.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ICalculatedCoverageReport : ICoverageReport
    {
        IList<ICalculatedCoverageReportItem> ReportItems { get; }
    }
}
