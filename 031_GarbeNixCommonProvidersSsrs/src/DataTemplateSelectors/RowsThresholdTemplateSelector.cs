/*
 * Gives a ReportMetadata row YellowTemplate once NumberOfRows reaches YellowAverageRowsThreshold:
 * with a threshold of 1000, exactly 1000 rows is yellow. A threshold below 1 turns the check off.
 * The profile is read on each call, so a changed threshold applies at the next selection.
 */
using System.Windows;
using System.Windows.Controls;

using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
	public class RowsThresholdTemplateSelector : DataTemplateSelector
	{
		public DataTemplate DefaultTemplate { get; set; }

		public DataTemplate YellowTemplate { get; set; }

		public override DataTemplate SelectTemplate(object item, DependencyObject container)
		{
			var reportMetadata = item as ReportMetadata;
			if (reportMetadata == null || SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageRowsThreshold < 1)
			{
				return DefaultTemplate;
			}

            return reportMetadata.NumberOfRows >= SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageRowsThreshold ? YellowTemplate : DefaultTemplate;
		}
	}
}
