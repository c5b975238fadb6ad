/*
 * Holds coverage counts for one node and its optional Branches, forming a tree. Each count is
 * shown as a percentage of ObjectCount and as display text.
 */
using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class CalculatedCoverageStateTreeModel
    {
        public string Name { get; set; }
        public int FailedCount { get; set; }
        public int PassedCount { get; set; }
        public int InconclusiveCount { get; set; }
        public int NotCoveredCount { get; set; }
        public int ObjectCount { get; set; }

        public List<CalculatedCoverageStateTreeModel> Branches { get; set; }

        public double PassedPercent => ToPercent(PassedCount);

        public double FailedPercent => ToPercent(FailedCount);

        public double InconclusivePercent => ToPercent(InconclusiveCount);

        public double NotCoveredPercent => ToPercent(NotCoveredCount);

        public string PassedDescription => Describe(PassedCount, PassedPercent);

        public string FailedDescription => Describe(FailedCount, FailedPercent);

        public string InconclusiveDescription => Describe(InconclusiveCount, InconclusivePercent);

        public string NotCoveredDescription => Describe(NotCoveredCount, NotCoveredPercent);
        /// <summary>
        /// Joins the count and a one-decimal percent using the current culture. For example, 3 and
        /// 37.5 give "3 (37.5%)" under an English culture.
        /// </summary>
        private static string Describe(int count, double percent)
        {
            return string.Format(CultureInfo.CurrentCulture, "{0} ({1:N1}%)", count, percent);
        }

        /// <summary>
        /// False both for null Branches and for an empty list, so callers need not null-check.
        /// </summary>
        public bool HasChildren => Branches != null && Branches.Count > 0;

        /// <summary>
        /// Example: a count of 3 with ObjectCount 8 gives 37.5. A zero or negative ObjectCount
        /// returns 0 instead of dividing by zero, and multiplying by 100.0 keeps the division
        /// floating-point.
        /// </summary>
        private double ToPercent(int count)
        {
            if (ObjectCount <= 0)
                return 0;

            return (count * 100.0) / ObjectCount;
        }
    }
}
