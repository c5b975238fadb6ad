/*
 * Formats a numeric size for WPF bindings as text in B, KB, MB, GB or TB, stepping by 1024, and
 * returns null for null or non-numeric input; converting back is not supported.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.Converters
{
	public class DataSizeConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			if (value == null)
			{
				return null;
			}

			// Only these numeric types are accepted; byte, uint or ulong values fall through and
			// return null.
			if (value is short || value is int || value is long || value is decimal || value is float || value is double)
			{
				var size = System.Convert.ToDouble(value, CultureInfo.InvariantCulture);
				// The parameter gives the unit of the incoming value, case-insensitively: with
				// "mb", 3 becomes 3 × 1,048,576 bytes and shows as 3.0 MB. Unrecognised text
				// leaves the value as bytes.
				if (parameter != null)
				{
					var data = parameter.ToString().ToUpperInvariant();
					if (data == "KB")
					{
						size = size * 1024;
					}
					else if (data == "MB")
					{
						size = size * Math.Pow(1024, 2);
					}
					else if (data == "GB")
					{
						size = size * Math.Pow(1024, 3);
					}
					else if (data == "TB")
					{
						size = size * Math.Pow(1024, 4);
					}
				}

				// Bytes show without decimals; 1536 falls to the next branch and shows as 1.5 KB.
				if (size < 1024)
				{
					return size.ToString("N0", CultureInfo.CurrentCulture) + " B";
				}

				if (size >= 1024 && size < Math.Pow(1024, 2))
				{
					return (size / 1024).ToString("N1", CultureInfo.CurrentCulture) + " KB";
				}

				if (size >= Math.Pow(1024, 2) && size < Math.Pow(1024, 3))
				{
					return (size / Math.Pow(1024, 2)).ToString("N1", CultureInfo.CurrentCulture) + " MB";
				}

				if (size >= Math.Pow(1024, 3) && size < Math.Pow(1024, 4))
				{
					return (size / Math.Pow(1024, 3)).ToString("N1", CultureInfo.CurrentCulture) + " GB";
				}

				// Every value at or above 1024^4 is shown in TB.
				return (size / Math.Pow(1024, 4)).ToString("N1", CultureInfo.CurrentCulture) + " TB";
			}

			return null;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
