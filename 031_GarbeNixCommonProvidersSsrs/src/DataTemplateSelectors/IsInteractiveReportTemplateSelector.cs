/*
 * Chooses a row template by a ReportMetadata's IsInteractive flag: InteractiveRequestTemplate when
 * true, SubscriptionRequestTemplate otherwise. Any other item falls back to the base selector.
 */
using System.Windows;
using System.Windows.Controls;

using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
	public class IsInteractiveReportTemplateSelector : DataTemplateSelector
	{
		public DataTemplate InteractiveRequestTemplate { get; set; }

		public DataTemplate SubscriptionRequestTemplate { get; set; }

		public override DataTemplate SelectTemplate(object item, DependencyObject container)
		{
			var reportMetadata = item as ReportMetadata;
			if (reportMetadata != null)
			{
				return reportMetadata.IsInteractive ? this.InteractiveRequestTemplate : this.SubscriptionRequestTemplate;
			}

			return base.SelectTemplate(item, container);
		}
	}
}
