/*
 * Chooses how a grid cell for a report timing column is styled, by the share of the report's
 * average runtime that the column's phase takes. The column Tag (DATA, PROCESSING or RENDERING,
 * compared case-insensitively) picks which average time is divided by the average runtime. The
 * resulting ratio is checked against the red threshold first, then the yellow one. All thresholds
 * come from the shared SsrsMonitoringConsoleProfile.
 */
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Providers.Ssrs.Models;
using Telerik.Windows.Controls.GridView;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
    public class CategoricalTimeTemplateSelector : DataTemplateSelector
    {
        public DataTemplate DefaultTemplate { get; set; }

        public DataTemplate YellowTemplate { get; set; }

        public DataTemplate RedTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var report = item as ReportMetadata;
            var cell = container as GridViewCell;

            // Default styling applies when the row is not a ReportMetadata, when the container is
            // not a GridViewCell, when the cutoff is effectively zero (below 0.00001), or when the
            // average runtime does not exceed the cutoff. As a result, only reports slower than a
            // positive cutoff are ever colored.
            if (report == null || cell == null || (SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.AverageTimeCutoff < 0.00001) || (report.AverageRuntimeInSeconds <= SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.AverageTimeCutoff))
            {
                return DefaultTemplate;
            }

            // A column with no Tag yields an empty string and falls into the default case with a
            // ratio of 0.
            var cellTag = cell.Column != null && cell.Column.Tag != null ? cell.Column.Tag.ToString().ToUpperInvariant() : string.Empty;
            double percentTime;

            switch (cellTag)
            {
                case "DATA":
                    // Example: 300 ms of data retrieval in a 1000 ms average runtime gives 0.3,
                    // and that fraction is compared directly with the thresholds.
                    percentTime = report.AverageDataRetrievalInMilliseconds / report.AverageRuntimeInMilliseconds;
                    break;

                case "PROCESSING":
 					percentTime = report.AverageProcessingTimeInMilliseconds / report.AverageRuntimeInMilliseconds;
                    break;

                case "RENDERING":
                    percentTime = report.AverageRenderingTimeInMilliseconds / report.AverageRuntimeInMilliseconds;

                    break;
                default:
                    percentTime = 0;
                    break;
            }

            // Red is tested before yellow, so a ratio that reaches both thresholds is shown red.
            if (percentTime >= SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.RedTimePercentageThreshold)
            {
                return RedTemplate;
            }

            if (percentTime >= SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowTimePercentageThreshold)
            {
                return YellowTemplate;
            }

            return DefaultTemplate;
        }
    }
}
