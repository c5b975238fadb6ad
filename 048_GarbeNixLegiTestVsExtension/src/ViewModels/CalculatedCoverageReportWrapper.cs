/*
 * Turns a coverage report model into display-ready values. It copies the name, user and item list,
 * then adds up each of the four coverage states across every item's tree. Those sums become
 * formatted descriptions and a four-entry data-point list. All of this happens once in the
 * constructor, and the private setters keep the object fixed afterwards.
 */
namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using HostIntegration.Models;

    /// <summary>
    /// Class that represents a wrapper around a Calculated Coverage Report.
    /// </summary>
    public class CalculatedCoverageReportWrapper
    {
        public CalculatedCoverageReportWrapper(CalculatedCoverageReportModel report)
        {
            if (report == null)
            {
                throw new ArgumentNullException("report");
            }

            this.Name = report.Name;
            this.User = report.User;
            // The items are copied into a new list, so later changes to the report's own
            // collection do not change this one.
            this.ReportItems = new List<CalculatedCoverageReportItemModel>(report.ReportItems);

            // Enumerable.Sum over int is checked, so a sum beyond the int range throws
            // OverflowException instead of wrapping.
            var passed = this.ReportItems.Sum(x => x.CoverageStateTree.PassedCount);
            var failed = this.ReportItems.Sum(x => x.CoverageStateTree.FailedCount);
            var inconclusive = this.ReportItems.Sum(x => x.CoverageStateTree.InconclusiveCount);
            var notCovered = this.ReportItems.Sum(x => x.CoverageStateTree.NotCoveredCount);

            // Dividing the grand total by 100 makes count / total a percentage directly. For
            // example, with 30 passed, 10 failed, 0 inconclusive and 10 not covered, total is 0.5
            // and passed gives 30 / 0.5 = 60.
            var total = (passed + failed + inconclusive + notCovered) / 100.0;

            this.PassedDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Passed___0____1_N1___,
                passed,
                total);
            this.FailedDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Failed___0____1_N1___,
                failed,
                total);
            this.InconclusiveDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Inconclusive___0____1_N1___,
                inconclusive,
                total);
            this.NotCoveredDescription = DescriptionIfGreaterThanZero(
                Resources.CalculatedCoverageReportItemWrapper_CalculatedCoverageReportItemWrapper_Not_covered___0____1_N1___,
                notCovered,
                total);
            // Holds the raw counts rather than percentages, in the same order as the per-item
            // wrapper's DataPoints.
            this.TotalDataPoints = new List<int>
                                       {
                                           passed,
                                           failed,
                                           inconclusive,
                                           notCovered
                                       };
        }

        private static string DescriptionIfGreaterThanZero(string format, int count, double total)
        {
            // A count of zero or less gives an empty string, so the division never runs when every
            // count, and therefore the total, is zero.
            if (count <= 0)
            {
                return String.Empty;
            }

            return String.Format(CultureInfo.CurrentCulture, format, count, count / total);
        }

        public string Name { get; private set; }

        public string User { get; private set; }

        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists", Justification = "Is for serialization")]
        public List<CalculatedCoverageReportItemModel> ReportItems { get; private set; }

        public string PassedDescription { get; private set; }

        public string FailedDescription { get; private set; }

        public string InconclusiveDescription { get; private set; }

        public string NotCoveredDescription { get; private set; }

        public IList<int> TotalDataPoints { get; private set; }
    }
}
