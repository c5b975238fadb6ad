/*
 * Turns an elapsed time into compact text such as "1 h 2 m 3 s" for WPF bindings, for example 3723
 * seconds. The time comes either as a number or from a ReportMetadata's
 * AverageRuntimeInMilliseconds. A raw number counts as seconds unless the parameter is exactly
 * "m", which marks it as milliseconds. The metadata value always starts out as seconds. Converting
 * back is not supported.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.Converters
{
	public class ReportMetadataRuntimeConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			double elapsedTime;
			bool? isLongRunningReport;
            if (value is short || value is int || value is long || value is double || value is float)
            {
                elapsedTime = System.Convert.ToDouble(value, CultureInfo.InvariantCulture);
                isLongRunningReport = parameter != null && parameter.ToString() == "m";
            }
            else
            {
                isLongRunningReport = false;
                ReportMetadata reportMetadata = value as ReportMetadata;
                if (reportMetadata != null)
                {
                    elapsedTime = reportMetadata.AverageRuntimeInMilliseconds;
                }
                else
                {
                    return null;
                }
            }

            // A fractional value in seconds mode is rescaled to milliseconds so the fraction is
            // kept: 2.5 becomes 2500 ms and shows as "2.50 s". A fractional value already in
            // milliseconds is truncated instead.
            var fractionalElapsedTime = elapsedTime % 1;
			if (isLongRunningReport == false && fractionalElapsedTime > 0.0)
			{
				elapsedTime = elapsedTime * 1000;
				isLongRunningReport = true;
			}

		    // The cast to int drops any remaining fraction.
		    var ts = isLongRunningReport.GetValueOrDefault() ? new TimeSpan(0, 0, 0, 0, (int)elapsedTime) : new TimeSpan(0, 0, 0, (int)elapsedTime);
			var timeInterval = string.Empty;
			if (ts.Days > 0)
			{
				timeInterval += ts.Days + " d";
			}

			if (ts.Hours > 0)
			{
				timeInterval += " " + ts.Hours + " h";
			}

			if (ts.Minutes > 0)
			{
				timeInterval += " " + ts.Minutes + " m";
			}

			// Days, hours and minutes appear only when non-zero, but seconds always appear, so 0
			// gives "0 s". Two decimals are shown only when milliseconds remain.
			if (ts.Milliseconds > 0)
			{
				var milliseconds = (double)ts.Milliseconds / 1000;
				var seconds = ts.Seconds + milliseconds;
				timeInterval += " " + seconds.ToString("N2", CultureInfo.CurrentCulture) + " s";
			}
			else
			{
				timeInterval += " " + ts.Seconds + " s";
			}

			// Trim removes the leading space left when the first part appended is not days.
			return timeInterval.Trim();
		}
		
		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
