/*
 * Turns values into XAttributes as extension methods, with the overload chosen by the value's type
 * and the attribute named by the second argument. Numbers, bools, Guids and bytes are formatted
 * with the invariant culture. A null string becomes an empty attribute. The byte array, Uri,
 * FileVersion and Enum overloads throw ArgumentNullException on null.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using System.Xml.Linq;
#pragma warning disable 1591

namespace GarbeNix.Common.Helper
{
	/// <summary>
	/// Extension methods on values to create <see cref="XAttribute"/>s.
	/// </summary>
	[Localizable(false)]
	public static class XAttributeProducers
	{
		[SuppressMessage("Microsoft.Design", "CA1057:StringUriOverloadsCallSystemUriOverloads", Justification = "No. Really, no.")]
		public static XAttribute ToXAttribute(this string value, string elementName)
		{
			// Null is written as an empty value, so a reader sees null and "" alike.
			return value == null
			       	? new XAttribute(elementName, string.Empty)
			       	: new XAttribute(elementName, value);
		}

		public static XAttribute ToXAttribute(this bool value, string elementName)
		{
			// Gives "True" or "False", which bool.TryParse in XAttributeParsers.Boolean reads back
			// since it ignores case.
			return new XAttribute(elementName, value.ToString(CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this Guid value, string elementName)
		{
			// "D" writes 32 hex digits in hyphenated 8-4-4-4-12 groups, a form the Guid string
			// constructor accepts.
			return new XAttribute(elementName, value.ToString("D", CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this DateTime value, string elementName)
		{
			// UTC in the pattern XAttributeParsers.DateTime reads back (a local time is converted).
			return new XAttribute(elementName, (value.Kind == DateTimeKind.Local ? value.ToUniversalTime() : value).ToString("yyyy-MM-dd HH:mm:ss.ffffff", CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this int value, string elementName)
		{
			// "G" gives plain decimal digits with an optional leading minus, matching
			// NumberStyles.Integer on the reading side.
			return new XAttribute(elementName, value.ToString("G", CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this long value, string elementName)
		{
			return new XAttribute(elementName, value.ToString("G", CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this float value, string elementName)
		{
			return new XAttribute(elementName, value.ToString("G", CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this double value, string elementName)
		{
			return new XAttribute(elementName, value.ToString("G", CultureInfo.InvariantCulture));
		}

		public static XAttribute ToXAttribute(this byte[] value, string elementName)
		{
			if (value == null)
				throw new ArgumentNullException("value");
			// 512 is only the starting capacity; longer arrays grow the builder.
			var builder = new StringBuilder(512);
			var length = value.Length;
			for (var i = 0; i < length; ++i)
			{
				// "X2" pads each byte to two uppercase digits, so {0x0A, 0xFF} gives "0AFF";
				// unpadded, 0x0A would become "A" and break the two-character pairs the parser
				// reads. An empty array gives an empty value.
				builder.Append(value[i].ToString("X2", CultureInfo.InvariantCulture));
			}
			return new XAttribute(elementName, builder.ToString());
		}

		public static XAttribute ToXAttribute(this Uri value, string elementName)
		{
			if (value == null)
				throw new ArgumentNullException("value");
			return new XAttribute(elementName, value.ToString());
		}

		public static XAttribute ToXAttribute(this Wrappers.FileVersion value, string elementName)
		{
			if (value == null)
				throw new ArgumentNullException("value");
			return new XAttribute(elementName, value.ToString());
		}

		public static XAttribute ToXAttribute(this Enum value, string elementName)
		{
			if (value == null)
				throw new ArgumentNullException("value");
			// Writes the member name, or the number when no member matches, both of which
			// Enum.Parse accepts.
			return new XAttribute(elementName, value.ToString());
		}
	}
}
