/*
 * Selects a display template from a ReportMetadata's ReportServicesItemType. Shared and plain data
 * sets share one template, and so do folders and sites. Unknown and unlisted types get
 * EmptyDataTemplate, which the constructor creates so it is never null. Items that are not
 * ReportMetadata go to the base selector.
 */
using System.Windows;
using System.Windows.Controls;

using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
	public class ReportMetadataTemplateSelector : DataTemplateSelector
	{
		public ReportMetadataTemplateSelector()
		{
			this.EmptyDataTemplate = new DataTemplate();
		}

		public DataTemplate DataSetDataTemplate { get; set; }
		public DataTemplate DataSourceDataTemplate { get; set; }
		/// <summary>
		/// The private setter keeps callers from replacing the empty template; the four settable
		/// templates return null if never assigned.
		/// </summary>
		public DataTemplate EmptyDataTemplate { get; private set; }
		public DataTemplate FolderDataTemplate { get; set; }
		public DataTemplate ReportDataTemplate { get; set; }

		public override DataTemplate SelectTemplate(object item, DependencyObject container)
		{
			var reportMetadata = item as ReportMetadata;
			if (reportMetadata != null)
			{
				switch (reportMetadata.ReportServicesItemType)
				{
					case ReportServicesItemType.Unknown:
						{
							return this.EmptyDataTemplate;
						}

					case ReportServicesItemType.Report:
						{
							return this.ReportDataTemplate;
						}

					case ReportServicesItemType.DataSource:
						{
							return this.DataSourceDataTemplate;
						}

					case ReportServicesItemType.SharedDataSet:
					case ReportServicesItemType.DataSet:
						{
							return this.DataSetDataTemplate;
						}

					case ReportServicesItemType.Folder:
					case ReportServicesItemType.Site:
						{
							return this.FolderDataTemplate;
						}

					default:
						{
							return this.EmptyDataTemplate;
						}
				}
			}

			return base.SelectTemplate(item, container);
		}
	}
}
