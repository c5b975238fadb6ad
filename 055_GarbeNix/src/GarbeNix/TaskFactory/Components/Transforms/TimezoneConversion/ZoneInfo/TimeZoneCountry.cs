using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
    /// <summary>
    /// Represents a Country
    /// </summary>
    public class TimeZoneCountry
    {
        /// <summary>
        /// Offset is kept as the string it was given and is not parsed here.
        /// </summary>
        internal struct TimeZoneRecord
        {
            public string Identifier;
            public string ZoneName;
            public string Offset;
        }


        private string _code;
        List<TimeZoneRecord> _timeZones;
        private string _name;

        /// <summary>
        /// Private so every instance gets its zone list through the public-facing constructor chain
        /// and the list is never null.
        /// </summary>
        private TimeZoneCountry()
        {
            _timeZones = new List<TimeZoneRecord>();
        }
        internal TimeZoneCountry(string code) : this()
        {
            _code = code;
        }

        /// <summary>
        /// Gets the name of the country.
        /// </summary>
        /// <value>The name of the country.</value>
        public string Name
        {
            get { return _name; }
            internal set { _name = value; }
        }
        /// <summary>
        /// Gets the country code.
        /// </summary>
        /// <value>The country code.</value>
        public string Code
        {
            get { return _code; }
        }
        /// <summary>
        /// Gets the names of the time zones supported by this country.
        /// </summary>
        /// <value>The time zones.</value>
        public string[] TimeZones
        {
            // Builds a new array on each read, in the order zones were added; duplicates are kept,
            // and the array is empty when no zone has been added.
            get { return _timeZones.Select(s => s.ZoneName).ToArray(); }
        }
        internal void AddZone(string zoneName, string identifier, string offset)
        {
            _timeZones.Add(new TimeZoneRecord() { ZoneName = zoneName, Identifier = identifier, Offset = offset });
        }

        /// <summary>
        /// Returns the live list rather than a copy, so internal callers that add to or remove from
        /// it change what TimeZones reports.
        /// </summary>
        internal List<TimeZoneRecord> Zones { get { return _timeZones; } }

    }

}
