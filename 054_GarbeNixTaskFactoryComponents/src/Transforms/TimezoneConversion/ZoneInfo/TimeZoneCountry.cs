/*
 * Holds one country's code, name and the time zones assigned to it. Zones are appended through
 * AddTimeZone and read back either as names only or as the full internal records.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
	public class TimeZoneCountry
	{
		#region Private Members
		private string _code;
		private List<_timezone> _timezones;

		#endregion Private Members


		#region Constructors

		private TimeZoneCountry()
		{
			_timezones = new List<_timezone>();
		}

		internal TimeZoneCountry(string code) : this()
		{
			_code = code;
		}

		#endregion Constructors


		#region Public Properties
		
		public string Name { get; internal set; }
		
		public string Code 
		{
			get { return _code; }
		}

		/// <summary>
		/// Builds a new array on each read, in insertion order, so changing it leaves the stored
		/// list untouched.
		/// </summary>
		public string[] TimeZones
		{
			get { return _timezones.Select(e => e.TimeZoneName).ToArray(); }
		}
		#endregion Public Properties

		#region Internal Members

		internal void AddTimeZone(string tzname, string coordinates, string comment)
		{
			_timezones.Add(new _timezone() { TimeZoneName = tzname, Coordinates = coordinates, Comment = comment });
		}

		/// <summary>
		/// Returns the live list itself, so internal callers see coordinates and comments, and
		/// their changes persist.
		/// </summary>
		internal List<_timezone> TimeZone
		{
			get { return _timezones; }
		}

		internal struct _timezone
		{
			public string Coordinates;
			public string TimeZoneName;
			public string Comment;
		}
		#endregion Internal Members
	}

}
