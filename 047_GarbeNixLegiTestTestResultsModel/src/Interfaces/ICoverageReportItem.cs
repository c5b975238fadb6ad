/*
 * One entry of a coverage report, linked by CoverageReportId, with an optional context id, a path
 * and a name.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ICoverageReportItem
    {
        Int64 Id { get; set; }
     
        Int64 CoverageReportId { get; set; }
     
        Nullable<Guid> ContextId { get; set; }
     
        String Path { get; set; }
     
        String Name { get; set; }
    }
}
