/*
 * Stored pass, fail, inconclusive and not-covered counts for one coverage report item, linked by
 * CoverageReportItemId.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ICoverageReportItemData
    {
        Int64 Id { get; set; }
     
        Int64 CoverageReportItemId { get; set; }
     
        Int32 Pass { get; set; }
     
        Int32 Fail { get; set; }
     
        Int32 Inconclusive { get; set; }
     
        Int32 NotCovered { get; set; }
    }
}
