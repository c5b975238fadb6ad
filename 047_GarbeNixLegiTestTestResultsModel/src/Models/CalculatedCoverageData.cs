/*
 * Coverage results as pass, fail, inconclusive and not-covered counts against a total ObjectCount.
 * A tree node form carries named branches and display strings, and a flat form carries counts
 * only; each form turns counts into percentages on every read. A report holds a list of items, and
 * each item points at one tree.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Helper;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    /// <summary>
    /// One named node of the coverage tree. Its counts are set by callers and are not summed from
    /// Branches.
    /// </summary>
    public class CalculatedCoverageStateTree
    {
        public string Name { get; set; }
        public int FailedCount { get; set; }
        public int PassedCount { get; set; }
        public int InconclusiveCount { get; set; }
        public int NotCoveredCount { get; set; }
        public int ObjectCount { get; set; }
        /// <summary>
        /// May be null; HasChildren treats null and empty alike.
        /// </summary>
        public List<CalculatedCoverageStateTree> Branches { get; set; }

        public double PassedPercent
        {
            get
            {
                return ToPercent(PassedCount);
            }
        }

        public double FailedPercent
        {
            get
            {
                return ToPercent(FailedCount);
            }
        }

        public double InconclusivePercent
        {
            get
            {
                return ToPercent(InconclusiveCount);
            }
        }

        public double NotCoveredPercent
        {
            get
            {
                return ToPercent(NotCoveredCount);
            }
        }

        public string PassedDescription
        {
            get
            {
                return Describe(PassedCount, PassedPercent);
            }
        }

        public string FailedDescription
        {
            get
            {
                return Describe(FailedCount, FailedPercent);
            }
        }

        public string InconclusiveDescription
        {
            get
            {
                return Describe(InconclusiveCount, InconclusivePercent);
            }
        }

        public string NotCoveredDescription
        {
            get
            {
                return Describe(NotCoveredCount, NotCoveredPercent);
            }
        }

        /// <summary>
        /// Formats the count with the percent to one decimal, e.g. 3 and 37.5 give "3 (37.5%)".
        /// Digit and decimal separators follow the current culture.
        /// </summary>
        private static string Describe(int count, double percent)
        {
            return string.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} ({1:N1}%)", count, percent);
        }

        public bool HasChildren
        {
            get
            {
                return Branches != null && Branches.Count > 0;
            }
        }

        /// <summary>
        /// A zero or negative ObjectCount gives 0 instead of dividing by zero. Multiplying by 100.0
        /// forces floating division, so 3 of 8 gives 37.5 rather than a truncated integer. Counts
        /// are not checked against ObjectCount, so results above 100 are possible.
        /// </summary>
        private double ToPercent(int count)
        {
            if (ObjectCount <= 0)
                return 0;

            return ((count * 100.0) / ObjectCount);
        }
    }

    public class CalculatedCoverageReport
    {
        /// <summary>
        /// The list is created here, and the private setter stops callers from replacing it, so
        /// ReportItems is never null after construction.
        /// </summary>
        public CalculatedCoverageReport()
        {
            ReportItems = new List<CalculatedCoverageReportItem>();
        }

        public long Id { get; set; }
        public string Name { get; set; }
        public string User { get; set; }
        public bool IsTreeView { get; set; }
        public List<CalculatedCoverageReportItem> ReportItems { get; private set; }
    }

    public class CalculatedCoverageReportItem
    {
        public long Id { get; set; }
        public long CoverageReportId { get; set; }
        public Guid? ContextId { get; set; }
        public string Path { get; set; }
        public string Name { get; set; }
        public CalculatedCoverageStateTree CoverageStateTree { get; set; }
    }

    /// <summary>
    /// Flat counterpart of the tree node, with the same percent rule but no branches or description
    /// strings.
    /// </summary>
    public class CalculatedCoverageState : ICoverageState
    {
        public int PassedCount { get; set; }

        public int FailedCount { get; set; }

        public int InconclusiveCount { get; set; }

        public int NotCoveredCount { get; set; }

        public int ObjectCount { get; set; }

        public double PassedPercent
        {
            get
            {
                return ToPercent(PassedCount);
            }
        }

        public double FailedPercent
        {
            get
            {
                return ToPercent(FailedCount);
            }
        }

        public double InconclusivePercent
        {
            get
            {
                return ToPercent(InconclusiveCount);
            }
        }

        public double NotCoveredPercent
        {
            get
            {
                return ToPercent(NotCoveredCount);
            }
        }

        /// <summary>
        /// Same rule as the tree node: 0 when ObjectCount is not positive, otherwise count times
        /// 100 over ObjectCount.
        /// </summary>
        private double ToPercent(int count)
        {
            if (ObjectCount <= 0)
                return 0;

            return ((count * 100.0) / ObjectCount);
        }
    }
} 
