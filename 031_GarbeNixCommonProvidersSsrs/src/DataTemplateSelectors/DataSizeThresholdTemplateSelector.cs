using System.Windows;
using System.Windows.Controls;

using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
	/// <summary>
	/// Picks the yellow row template when a report's NumberOfBytes reaches the profile's
	/// YellowAverageDataSizeThreshold, otherwise the default template.
	/// </summary>
	public class DataSizeThresholdTemplateSelector : DataTemplateSelector
	{
		public DataTemplate DefaultTemplate { get; set; }

		public DataTemplate YellowTemplate { get; set; }

		public override DataTemplate SelectTemplate(object item, DependencyObject container)
		{
			var reportMetadata = item as ReportMetadata;
			// A threshold below 1 turns the highlight off, so every row, and any item that is not
			// a ReportMetadata, gets the default template.
			if (reportMetadata == null || SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageDataSizeThreshold < 1)
			{
				return DefaultTemplate;
			}

			return reportMetadata.NumberOfBytes >= SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageDataSizeThreshold ? YellowTemplate : DefaultTemplate;
		}
	}
}
