/*
 * Converts a wall-clock date and time from one IANA time zone to another, using NodaTime and a
 * tzdb data file. The constructor loads the database once into a cached zone provider.
 * ConvertTimezone then reads both zones from that provider. It reads the input as a local time in
 * the source zone and finds the matching instant. It returns the wall-clock time at that instant
 * in the target zone. Zone names that are empty, cannot be looked up or are unknown all surface as
 * ArgumentException.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using NodaTime;
using NodaTime.TimeZones;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion
{
    public class TimezoneConversion
    {
        private IDateTimeZoneProvider _timeZones;
        /// <summary>
        /// The stream is only needed while the source is read; the cache then serves zone lookups
        /// for the object's lifetime.
        /// </summary>
        public TimezoneConversion(string pathToDb)
        {
            using (var stream = File.OpenRead(pathToDb))
            {
                var source = TzdbDateTimeZoneSource.FromStream(stream);
                _timeZones = new DateTimeZoneCache(source);
            }
        }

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

            DateTimeZone fromZone = null;
            DateTimeZone toZone = null;

            // Any failure from the provider is rethrown as ArgumentException, so callers only have
            // to handle one exception type for a bad zone name.
            try
            {
                fromZone = _timeZones.GetZoneOrNull(fromTimezone);
            }
                
            catch (Exception)
            {
                throw new ArgumentException(string.Format("There was a problem locating the from time zone with the value of '{0}'. Please check the spelling of the time zone.", fromTimezone));
            }

                

            // GetZoneOrNull returns null for an ID that is not in the database, so an unknown name
            // is reported here.
            if (fromZone == null)
            {
                throw new ArgumentException(string.Format("There was a problem locating the from time zone with the value of '{0}'. Please check the spelling of the time zone.", fromTimezone));
            }

            try
            {
                toZone = _timeZones.GetZoneOrNull(toTimezone);
            }
                
            catch (Exception)
            {
                throw new ArgumentException(string.Format("There was a problem locating the to time zone with the value of '{0}'. Please check the spelling of the time zone.", toTimezone));
            }

            if (toZone == null)
            {
                throw new ArgumentException(string.Format("There was a problem locating the to time zone with the value of '{0}'. Please check the spelling of the time zone.", toTimezone));
            }
            // The ticks are kept and only the Kind is replaced, so the wall-clock value is
            // unchanged; any incoming offset or UTC meaning is dropped.
            dateToConvert = new DateTime(dateToConvert.Ticks, DateTimeKind.Local);
                

            // AtLeniently resolves local times that a daylight-saving change skips or repeats
            // instead of throwing.
            var fromZonedDateTime = fromZone.AtLeniently(LocalDateTime.FromDateTime(dateToConvert));
            // The instant is shown in the target zone and returned with Kind Unspecified. For
            // example, 12:00 in a zone at UTC+1 becomes 06:00 in a zone at UTC-5.
            return
                Instant.FromDateTimeOffset(fromZonedDateTime.ToDateTimeOffset())
                    .InZone(toZone)
                    .ToDateTimeUnspecified();
        }
    }
}
