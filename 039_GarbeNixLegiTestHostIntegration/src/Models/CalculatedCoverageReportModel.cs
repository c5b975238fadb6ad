/*
 * Holds a coverage report's identity, owner and tree-view flag together with its calculated
 * entries.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class CalculatedCoverageReportModel
    {
        public CalculatedCoverageReportModel()
        {
            ReportItems = new List<CalculatedCoverageReportItemModel>();
        }

        public long Id { get; set; }

        public string Name { get; set; }

        public string User { get; set; }

        public bool IsTreeView { get; set; }

        /// <summary>
        /// The constructor creates this list, so a new instance never has null items; the private
        /// setter means callers fill it rather than replace it.
        /// </summary>
        public List<CalculatedCoverageReportItemModel> ReportItems { get; private set; }
    }
}
