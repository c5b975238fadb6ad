/*
 * Formats a TimeSpan as words taken from resource strings. The minimum, maximum and zero values
 * get fixed texts. Otherwise each positive day, hour and minute component is written with a plural
 * suffix when it is not 1, and seconds carry one rounded tenths digit.
 */
using System;
using System.Globalization;
using System.Text;

namespace GarbeNix.Common.Helper {

	public static class TimeSpanExtensions {

		public static String FormatTimeSpan( this TimeSpan timeSpan ) {
			if( timeSpan == TimeSpan.MinValue ) {
				return ApplicationResources.TimeSpanMinimum;
			}
			if( timeSpan == TimeSpan.MaxValue ) {
				return ApplicationResources.TimeSpanMaximum;
			}
			if( timeSpan == TimeSpan.Zero ) {
				return ApplicationResources.TimeSpanZero;
			}
			var resultString = new StringBuilder();
			if( timeSpan.Days > 0 ) {
				resultString.AppendFormat( CultureInfo.InvariantCulture, "{0} {1}{2} ", timeSpan.Days, ApplicationResources.TimeSpanDaysString, timeSpan.Days != 1 ? ApplicationResources.TimeSpanPluralizingS : String.Empty );
			}
			if( timeSpan.Hours > 0 ) {
				resultString.AppendFormat( CultureInfo.InvariantCulture, "{0} {1}{2} ", timeSpan.Hours, ApplicationResources.TimeSpanHoursString, timeSpan.Hours != 1 ? ApplicationResources.TimeSpanPluralizingS : String.Empty );
			}
			if( timeSpan.Minutes > 0 ) {
				resultString.AppendFormat( CultureInfo.InvariantCulture, "{0} {1}{2} ", timeSpan.Minutes, ApplicationResources.TimeSpanMinutesString, timeSpan.Minutes != 1 ? ApplicationResources.TimeSpanPluralizingS : String.Empty );
			}
			var decimalPlaceDisplayed = false;
			if( timeSpan.Seconds > 0 ) {
				// Milliseconds divided by 100 and rounded away from zero give the tenths digit.
				// For example, 2 s 340 ms gives 3.4, which rounds to 3 and is written as "2.3"
				// followed by the seconds word and plural suffix. Under 50 ms the digit rounds to
				// 0 and whole seconds are written.
				var roundedValue = Math.Round( ( Double )timeSpan.Milliseconds / 100, MidpointRounding.AwayFromZero );
				// This is set even when whole seconds are written, so milliseconds are not
				// appended a second time below.
				decimalPlaceDisplayed = true;
				if( roundedValue > 0 ) {
					resultString.AppendFormat( CultureInfo.InvariantCulture, "{0}.{1} {2}{3} ", timeSpan.Seconds, roundedValue, ApplicationResources.TimeSpanSecondsString, timeSpan.Seconds != 1 ? ApplicationResources.TimeSpanPluralizingS : String.Empty );
				}
				else {
					resultString.AppendFormat( CultureInfo.InvariantCulture, "{0} {1}{2} ", timeSpan.Seconds, ApplicationResources.TimeSpanSecondsString, timeSpan.Seconds != 1 ? ApplicationResources.TimeSpanPluralizingS : String.Empty );
				}
			}
			if( decimalPlaceDisplayed || timeSpan.Milliseconds <= 0 ) {
				// Each segment ends with a space, so Trim drops the trailing one.
				return resultString.Replace( " .", " " ).ToString().Trim();
			}
			// otherwise
			var msOnlyRoundedValue = Math.Round( ( Double )timeSpan.Milliseconds / 100, MidpointRounding.AwayFromZero );
			resultString.AppendFormat( ".{0} {1}", msOnlyRoundedValue.ToString( CultureInfo.InvariantCulture ), ApplicationResources.TimeSpanSecondsString );
			return resultString.Replace( " .", " " ).ToString().Trim();
		}
	}
}
