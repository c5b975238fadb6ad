/*
 * Maps an SsrsCatalogItem to a vector icon for WPF bindings. Folders and sites get FolderIcon and
 * reports get ReportIcon. Other item types and non-catalog values get Geometry.Empty. Both icons
 * are assigned by the consumer; if one is left unset, the matching items get null.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.Converters
{
	[SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses", Justification = "False positive.")]
	public class SsrsItemIconConverter : IValueConverter
	{
		public Geometry FolderIcon { get; set; }

		public Geometry ReportIcon { get; set; }

		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			var catalogItem = value as SsrsCatalogItem;
			if (catalogItem != null)
			{
				switch (catalogItem.ItemType)
				{
					case SsrsItemType.Folder:
					case SsrsItemType.Site:
						{
							return this.FolderIcon;
						}

					case SsrsItemType.Report:
						{
						    return this.ReportIcon;
						}
				}
			}

			return Geometry.Empty;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
