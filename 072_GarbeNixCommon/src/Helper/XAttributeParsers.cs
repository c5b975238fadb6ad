using System;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Linq;

namespace GarbeNix.Common.Helper
{
	/// <summary>
	/// Offers static helpers for parsing <see cref="XAttribute"/>s.
	/// </summary>
	[Localizable(false)]
	public static class XAttributeParsers
	{
		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="Uri"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="Uri"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Uri(Action<Uri> store)
		{
			return value =>
				{
					// Empty or null text is rejected before any of the attempts, so the store is
					// never called with an empty relative Uri.
					if (string.IsNullOrEmpty(value))
						return false;
					Uri output;
					// RelativeOrAbsolute accepts nearly any string, so the later Absolute and
					// Relative attempts only run when this one fails.
					if (System.Uri.TryCreate(value, UriKind.RelativeOrAbsolute, out output))
					{
						store(output);
						return true;
					}
					if (System.Uri.TryCreate(value, UriKind.Absolute, out output))
					{
						store(output);
						return true;
					}
					if (System.Uri.TryCreate(value, UriKind.Relative, out output))
					{
						store(output);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="Guid"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="Guid"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Guid(Action<Guid> store)
		{
			return value =>
				{
					Guid guid;
					try
					{
						// Null, badly formed and out-of-range text each throw one of the
						// exceptions below. Each is reported as a failed parse, not raised.
						guid = new Guid(value);
					}
					catch (FormatException)
					{
						return false;
					}
					catch (ArgumentNullException)
					{
						return false;
					}
					catch (OverflowException)
					{
						return false;
					}
					store(guid);
					return true;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="byte[]"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="byte[]"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> ByteArray(Action<byte[]> store)
		{
			return value =>
				{
					// Two hex digits make one byte, so "0AFF" gives two bytes; an odd trailing
					// digit is ignored. A null value throws here, outside the try.
					var bytes = new byte[value.Length / 2];
					try
					{
						for (var i = 0; i < value.Length / 2; ++i)
						{
							// Each pair is parsed as invariant hex; a non-hex pair throws
							// FormatException and nothing is stored.
							bytes[i] = byte.Parse(
								value.Substring(i * 2, 2),
								NumberStyles.HexNumber,
								CultureInfo.InvariantCulture);
						}
					}
					catch (FormatException)
					{
						return false;
					}
					catch (OverflowException)
					{
						return false;
					}
					catch (ArgumentException)
					{
						return false;
					}
					// The store is only called once every byte has parsed, so a bad pair never
					// yields a partially filled array.
					store(bytes);
					return true;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="Wrappers.FileVersion"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="Wrappers.FileVersion"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> FileVersion(Action<Wrappers.FileVersion> store)
		{
			return value =>
				{
					Wrappers.FileVersion version;
					try
					{
						// Only FormatException is treated as a parse failure; any other exception
						// from this constructor reaches the caller.
						version = new Wrappers.FileVersion(value);
					}
					catch (FormatException)
					{
						return false;
					}
					store(version);
					return true;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="DateTime"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="DateTime"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> DateTime(Action<DateTime> store)
		{
			return value =>
				{
					DateTime dateTime;
					// The round-trip "O" pattern matches what the DateTime producer writes. The
					// styles hand the stored value over in UTC, treating text without an offset as
					// UTC.
					if (System.DateTime.TryParseExact(
						value,
						"O",
						CultureInfo.InvariantCulture,
						DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal,
						out dateTime))
					{
						store(dateTime);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="int"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="int"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Int32(Action<int> store)
		{
			return text =>
				{
					int value;
					// Invariant culture keeps the sign and digit rules independent of the
					// machine's locale. Values outside the int range fail rather than wrap.
					if (int.TryParse(
						text,
						NumberStyles.Integer,
						CultureInfo.InvariantCulture,
						out value))
					{
						store(value);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="long"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="long"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Int64(Action<long> store)
		{
			return text =>
				{
					long value;
					if (long.TryParse(
						text,
						NumberStyles.Integer,
						CultureInfo.InvariantCulture,
						out value))
					{
						store(value);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="float"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="float"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Single(Action<float> store)
		{
			return text =>
				{
					float value;
					// NumberStyles.Float allows a leading sign, a decimal point and an exponent,
					// but no thousands separators.
					if (float.TryParse(
						text,
						NumberStyles.Float,
						CultureInfo.InvariantCulture,
						out value))
					{
						store(value);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="double"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="double"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Double(Action<double> store)
		{
			return text =>
				{
					double value;
					if (double.TryParse(
						text,
						NumberStyles.Float,
						CultureInfo.InvariantCulture,
						out value))
					{
						store(value);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes a <see cref="bool"/>
		/// </summary>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="bool"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Boolean(Action<bool> store)
		{
			return text =>
				{
					bool value;
					// Accepts "True" or "False" in any case, with surrounding whitespace. This
					// matches the text written by the bool producer.
					if (bool.TryParse(text, out value))
					{
						store(value);
						return true;
					}
					return false;
				};
		}

		/// <summary>
		/// Provides an 'AttributeParser' that can be stored into an <see cref="Action{T}"/>
		/// that takes an <see cref="Enum"/>
		/// </summary>
		/// <typeparam name="T">The type of <see cref="Enum"/>.</typeparam>
		/// <param name="store">An <see cref="Action{T}"/> that takes 
		/// <see cref="Enum"/>s.</param>
		/// <returns></returns>
		public static Func<string, bool> Enumeration<T>(Action<T> store) where T : struct
		{
			return text =>
				{
					T value;
					try
					{
						// Enum.Parse matches names case-sensitively and also accepts numeric text,
						// even if that number is not a defined member. Its errors, including a
						// non-enum T, are ArgumentException, which is caught as a failure.
						value = (T) Enum.Parse(typeof (T), text);
					}
					catch (ArgumentException)
					{
						return false;
					}
					store(value);
					return true;
				};
		}
	}
}
