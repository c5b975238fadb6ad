using System;
using System.IO;
using NodaTime;
using NodaTime.TimeZones;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion
{
    ///<summary>
    /// For converting the date from the convert tz to the set tz.
    ///</summary>
    public class TimezoneConversion
    {
        private IDateTimeZoneProvider _provider;


        ///<summary>
        ///</summary>
        ///<param name="pathToDb">Path to the timezone database file.</param>
        public TimezoneConversion(string pathToDb)
        {
            // The zone data is read fully into the cache while the stream is open; a missing file
            // throws from this constructor.
            using (var fileStream = File.OpenRead(pathToDb))
            {
                var source = TzdbDateTimeZoneSource.FromStream(fileStream);
                _provider = new DateTimeZoneCache(source);
            }
        }

        ///<summary>
        /// Converts a date from one timezone to another.
        ///</summary>
        ///<param name="fromTimezone">The from timezone.</param>
        ///<param name="toTimezone">To timezone.</param>
        ///<param name="dateToConvert">The date to convert from one timezone to the other.</param>
        ///<returns></returns>
        ///<exception cref="ArgumentException">When fromTimezone or toTimezone is null or empty or when the values are not resolvable to a timezone</exception>
        public DateTime ConvertTimezone(string fromTimezone, string toTimezone, DateTime dateToConvert)
        {

            if (string.IsNullOrEmpty(fromTimezone))
            {
                throw new ArgumentException("fromTimezone cannot be null or empty string.");
            }

            if (string.IsNullOrEmpty(toTimezone))
            {
                throw new ArgumentException("toTimezone cannot be null or empty string.");
            }

            //Need to use exception handling due to a bug in NodaTime that is supposedly fixed in version 1.0. 
            //But even if the string fromTimezone isn't found it doesn't return null it keeps looking until it locates a timezone

            DateTimeZone fromTimezoneObject = null;
            DateTimeZone toTimezonebject = null;

            try
            {
                // Any failure from the lookup is rethrown as ArgumentException, so callers only
                // handle one exception type for a bad zone name.
                fromTimezoneObject = _provider.GetZoneOrNull(fromTimezone);
            }
            catch (Exception)
            {
                throw new ArgumentException(string.Format("There was a problem locating the from time zone with the value of '{0}'. Please check the spelling of the time zone.", fromTimezone));
            }

            //probably never get here unless on v1.0 they fix get zone or null not to throw an exception when the string cannot be found....
            if (fromTimezoneObject == null)
            {
                throw new ArgumentException(string.Format("There was a problem locating the from time zone with the value of '{0}'. Please check the spelling of the time zone.", fromTimezone));
            }

            try
            {
                // Same handling as the source zone; both zones are checked before any conversion.
                toTimezonebject = _provider.GetZoneOrNull(toTimezone);
            }
            catch (Exception)
            {
                throw new ArgumentException(string.Format("There was a problem locating the to time zone with the value of '{0}'. Please check the spelling of the time zone.", toTimezone));
            }

            //probably never get here unless on v1.0 they fix get zone or null not to throw an exception when the string cannot be found....
            if (toTimezonebject == null)
            {
                throw new ArgumentException(string.Format("There was a problem locating the to time zone with the value of '{0}'. Please check the spelling of the time zone.", toTimezone));
            }

            //Must force the date kind to local.
            //It is best to just let the timezones handle setting the dates.
            dateToConvert = new DateTime(dateToConvert.Ticks, DateTimeKind.Local);

            // The tick count is kept and only the kind changes, so the wall-clock value is read as
            // a time in the source zone. AtLeniently picks a valid instant for times skipped or
            // repeated at a daylight saving change instead of throwing.
            var localizedDt = fromTimezoneObject.AtLeniently(LocalDateTime.FromDateTime(dateToConvert));

            // The result has kind Unspecified and holds the wall-clock time in the target zone.
            return Instant.FromDateTimeOffset(localizedDt.ToDateTimeOffset()).InZone(toTimezonebject).ToDateTimeUnspecified();
        }

    }
}
