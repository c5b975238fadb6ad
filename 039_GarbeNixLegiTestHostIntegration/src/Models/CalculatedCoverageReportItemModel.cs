/*
 * Holds one entry of a calculated coverage report, linked to its report by CoverageReportId. It
 * has an optional context, a path and name, and its coverage counts as a tree.
 */
using System;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class CalculatedCoverageReportItemModel
    {
        public long Id { get; set; }

        public long CoverageReportId { get; set; }

        public Guid? ContextId { get; set; }

        public string Path { get; set; }

        public string Name { get; set; }

        public CalculatedCoverageStateTreeModel CoverageStateTree { get; set; }
    }
}
