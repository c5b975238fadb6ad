/*
 * Builds delegates that compare two column values, chosen by a .NET type and a ValueComparisonType
 * and configured by an XML string. Create looks up a factory in a static table keyed by type and
 * comparison kind and passes it the comparer data. The factory returns a Func that takes two boxed
 * values and answers Equal, WithinTolerance or NotEqual. Every entry ends in Compare, which
 * settles null and DBNull first and then casts or converts both values to the target type before
 * the typed check runs. GetValueComparisonTypes reads the same table to report which kinds a type
 * supports.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

using AggregatorImplementations;

using Microsoft.SqlServer.Types;

using GarbeNix.Common.Helper;

#endregion

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
	/// <summary>
	/// All members are static. The only shared state is the comparer table: the static initializer
	/// fills it once, and afterwards it is only read through TryGetValue and ContainsKey.
	/// </summary>
	public static class ValueComparerFactory
	{
		/// <summary>
		/// Maps each supported (type, comparison kind) pair to a factory that takes the comparer
		/// data string. Most factories ignore that string and wrap a plain predicate in
		/// CompareBoolean, where Equal means the predicate held, so for LessThan a result of Equal
		/// means left &lt; right. Tolerance entries turn values into doubles first: DateTime and
		/// TimeSpan through Ticks, decimal by a cast. Strings are ordered by ordinal code units, so
		/// "B" sorts before "a" (66 &lt; 97). bool, Guid, byte[] and the spatial types have no
		/// ordering or tolerance entries.
		/// </summary>
		private static readonly Dictionary<ComparisonKey, Func<string, Func<object, object, ValueComparisonResult>>> ValueComparerFactoryMethods = new Dictionary<ComparisonKey, Func<string, Func<object, object, ValueComparisonResult>>>
			{
				{ new ComparisonKey(typeof(bool), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<bool>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(bool), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<bool>(x, y, (left, right) => left != right) },

				{ new ComparisonKey(typeof(byte), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<byte>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(byte), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<byte>(xmlData, value => value) },
				{ new ComparisonKey(typeof(byte), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<byte>(xmlData, value => value) },
			    { new ComparisonKey(typeof(byte), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<byte>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(byte), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<byte>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(byte), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<byte>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(byte), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<byte>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(byte), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<byte>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(byte[]), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<byte[]>(x, y, CompareByteArrays) },

				{ new ComparisonKey(typeof(char), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<char>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<char>(xmlData, value => value) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<char>(xmlData, value => value) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<char>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<char>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<char>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<char>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(char), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<char>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<DateTime>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<DateTime>(xmlData, value => value.Ticks) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<DateTime>(xmlData, value => value.Ticks) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<DateTime>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<DateTime>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<DateTime>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<DateTime>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(DateTime), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<DateTime>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(decimal), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<decimal>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<decimal>(xmlData, value => (double)value) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<decimal>(xmlData, value => (double)value) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<decimal>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<decimal>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<decimal>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<decimal>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(decimal), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<decimal>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(double), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<double>(x, y, (left, right) => Math.Abs(left - right) < double.Epsilon) },
                { new ComparisonKey(typeof(double), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<double>(xmlData, value => value) },
                { new ComparisonKey(typeof(double), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<double>(xmlData, value => value) },
                { new ComparisonKey(typeof(double), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<double>(x, y, (left, right) => Math.Abs(left - right) >= double.Epsilon) },
				{ new ComparisonKey(typeof(double), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<double>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(double), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<double>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(double), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<double>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(double), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<double>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(float), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<float>(x, y, (left, right) => Math.Abs(left - right) < float.Epsilon) },
				{ new ComparisonKey(typeof(float), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<float>(xmlData, value => value) },
				{ new ComparisonKey(typeof(float), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<float>(xmlData, value => value) },
			    { new ComparisonKey(typeof(float), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<float>(x, y, (left, right) => Math.Abs(left - right) >= float.Epsilon) },
				{ new ComparisonKey(typeof(float), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<float>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(float), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<float>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(float), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<float>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(float), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<float>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(Guid), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<Guid>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(Guid), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<Guid>(x, y, (left, right) => left != right) },

				{ new ComparisonKey(typeof(int), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<int>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<int>(xmlData, value => value) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<int>(xmlData, value => value) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<int>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<int>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<int>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<int>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(int), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<int>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(long), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<long>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<long>(xmlData, value => value) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<long>(xmlData, value => value) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<long>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<long>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<long>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<long>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(long), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<long>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(short), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<short>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<short>(xmlData, value => value) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<short>(xmlData, value => value) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<short>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<short>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<short>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<short>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(short), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<short>(x, y, (left, right) => left >= right) },

				{ new ComparisonKey(typeof(string), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<string>(x, y, (left, right) => left.Equals(right)) },
				{ new ComparisonKey(typeof(string), ValueComparisonType.StringMatch), CreateContentMatchComparer },
				{ new ComparisonKey(typeof(string), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<string>(x, y, (left, right) => !left.Equals(right)) },
				{ new ComparisonKey(typeof(string), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<string>(x, y, (left, right) => string.Compare(left, right, StringComparison.Ordinal) < 0) },
				{ new ComparisonKey(typeof(string), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<string>(x, y, (left, right) => string.Compare(left, right, StringComparison.Ordinal) <= 0) },
				{ new ComparisonKey(typeof(string), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<string>(x, y, (left, right) => string.Compare(left, right, StringComparison.Ordinal) > 0) },
				{ new ComparisonKey(typeof(string), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<string>(x, y, (left, right) => string.Compare(left, right, StringComparison.Ordinal) >= 0) },

				{ new ComparisonKey(typeof(SqlGeography), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<SqlGeography>(x, y, (left, right) => left.Equals(right)) },
				{ new ComparisonKey(typeof(SqlGeometry), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<SqlGeometry>(x, y, (left, right) => left.Equals(right)) },
				{ new ComparisonKey(typeof(SqlHierarchyId), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<SqlHierarchyId>(x, y, (left, right) => left.Equals(right)) },

				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.ExactValue), data => (x, y) => CompareBoolean<TimeSpan>(x, y, (left, right) => left == right) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.WithinPercentageTolerance), xmlData => CreatePercentageToleranceIComparable<TimeSpan>(xmlData, value => value.Ticks) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.WithinFixedTolerance), xmlData => CreateFixedToleranceIComparable<TimeSpan>(xmlData, value => value.Ticks) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.NotEqual), data => (x, y) => CompareBoolean<TimeSpan>(x, y, (left, right) => left != right) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.LessThan), data => (x, y) => CompareBoolean<TimeSpan>(x, y, (left, right) => left < right) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.LessThanOrEqualTo), data => (x, y) => CompareBoolean<TimeSpan>(x, y, (left, right) => left <= right) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.GreaterThan), data => (x, y) => CompareBoolean<TimeSpan>(x, y, (left, right) => left > right) },
				{ new ComparisonKey(typeof(TimeSpan), ValueComparisonType.GreaterThanOrEqualTo), data => (x, y) => CompareBoolean<TimeSpan>(x, y, (left, right) => left >= right) }
			};

		/// <summary>
		/// Walks every ValueComparisonType in enum order and keeps those registered for the given
		/// type. For Guid it yields only ExactValue and NotEqual; for an unregistered type it
		/// yields nothing. The query is lazy and checks the table again on each enumeration.
		/// </summary>
		public static IEnumerable<ValueComparisonType> GetValueComparisonTypes(Type compatibleType) => Enum.GetValues(typeof(ValueComparisonType))
			.OfType<ValueComparisonType>()
			.Where(et => ValueComparerFactoryMethods.ContainsKey(new ComparisonKey(compatibleType, et)));

		/// <summary>
		/// Compares lengths first, so arrays of different size fail without walking their elements;
		/// SequenceEqual then checks byte by byte. Null arrays never get here, because Compare
		/// handles null before calling the predicate.
		/// </summary>
		private static bool CompareByteArrays(byte[] left, byte[] right) => left.Length == right.Length && left.SequenceEqual(right);

		/// <summary>
		/// Reads a numeric setting from the comparer XML and falls back to defaultValue when the
		/// helper reports that the attribute could not be parsed.
		/// </summary>
		private static double GetDoubleAttributeValue(XElement element, string attributeName, double defaultValue)
		{
			// The parser callback assigns this on success; on failure the default below replaces
			// it.
			var value = 0.0;

			if (!element.ParseChildAttribute(attributeName, XAttributeParsers.Double(v => value = v)))
				value = defaultValue;

			return value;
		}

		/// <summary>
		/// Same pattern as GetDoubleAttributeValue, used for flags such as ignoreCase; a missing or
		/// unparsable attribute yields defaultValue.
		/// </summary>
		private static bool GetBoolAttributeValue(XElement element, string attributeName, bool defaultValue)
		{
			var value = false;

			if (!element.ParseChildAttribute(attributeName, XAttributeParsers.Boolean(v => value = v)))
				value = defaultValue;

			return value;
		}

		/// <summary>
		/// Parses the XML right away, so malformed comparer data throws when the comparer is built,
		/// not on the first comparison. The tolerance is captured in the returned closure. The
		/// converter maps each typed value to a double, which lets one percentage rule serve the
		/// integer, char, floating, decimal and time types.
		/// </summary>
		private static Func<object, object, ValueComparisonResult> CreatePercentageToleranceIComparable<T>(string xmlData, Func<T, double> converter) where T : IComparable
		{
			var element = XElement.Parse(xmlData);
			// Without a usable percentageTolerance attribute the default is 5, so the right value
			// may differ by up to five percent of the left value.
			var percentageTolerance = GetDoubleAttributeValue(element, "percentageTolerance", 5.0);
			return (left, right) => Compare<T>(left, right, (l, r) =>
			{
				// By this point Compare has already produced two non-null values of type T, so the
				// converter never sees null or DBNull.
				var leftValue = converter(l);
				var rightValue = converter(r);
				return ComparePercentageToleranceValues(leftValue, rightValue, percentageTolerance);
			});
		}

		#region Percentage Tolerance Comparison

		/// <summary>
		/// Boolean wrappers over ComparePercentageToleranceValues. Both Equal and WithinTolerance
		/// count as inside the tolerance.
		/// </summary>
		public static bool IsWithinPercentageTolerance(double left, double right, double percentageTolerance) => ComparePercentageToleranceValues(left, right, percentageTolerance) != ValueComparisonResult.NotEqual;

		/// <summary>
		/// The longs widen implicitly to double, so magnitudes beyond 2^53 are rounded before the
		/// ratio is taken.
		/// </summary>
		public static bool IsWithinPercentageTolerance(long left, long right, double percentageTolerance) => ComparePercentageToleranceValues(left, right, percentageTolerance) != ValueComparisonResult.NotEqual;

		public static bool IsWithinPercentageTolerance(decimal left, decimal right, double percentageTolerance) => ComparePercentageToleranceValues((double)left, (double)right, percentageTolerance) != ValueComparisonResult.NotEqual;

		/// <summary>
		/// The tolerance is relative to the left value: the code expresses right/left as a
		/// percentage and tests its distance from 100. For example, left 200 and right 210 give 105
		/// − 100 = 5, which is within a tolerance of 5. Left 210 and right 200 give about 95.24, a
		/// distance of 4.76. Because the base is the left value, swapping the arguments can change
		/// the outcome near the boundary.
		/// </summary>
		public static ValueComparisonResult ComparePercentageToleranceValues(double left, double right, double percentageTolerance)
		{
			// Values closer together than double.Epsilon count as identical and report Equal
			// rather than WithinTolerance.
			if (Math.Abs(left - right) < double.Epsilon)
				return ValueComparisonResult.Equal;

			// A zero left value would make the ratio infinite. Since the values already differ at
			// this point, any nonzero right value is NotEqual whatever the tolerance.
			if (Math.Abs(left) < double.Epsilon)
				return ValueComparisonResult.NotEqual;

			// The negated <= sends NaN to NotEqual, because every comparison with NaN is false. A
			// NaN left value reaches this line and ends up NotEqual.
			return !(Math.Abs(((right / left) * 100.0) - 100.0) <= percentageTolerance)
				? ValueComparisonResult.NotEqual
				: ValueComparisonResult.WithinTolerance;
		}

		#endregion

		/// <summary>
		/// Builds and captures the comparer the same way as the percentage version, but tests the
		/// absolute difference of the converted values.
		/// </summary>
		private static Func<object, object, ValueComparisonResult> CreateFixedToleranceIComparable<T>(string xmlData, Func<T, double> converter) where T : IComparable
		{
			var element = XElement.Parse(xmlData);
			// The default of 0 means that, without a fixedTolerance attribute, only identical
			// values pass (reported as Equal), and any difference is NotEqual.
			var fixedTolerance = GetDoubleAttributeValue(element, "fixedTolerance", 0);
			return (left, right) => Compare<T>(left, right, (l, r) =>
			{
				var leftValue = converter(l);
				var rightValue = converter(r);
				return CompareFixedToleranceValues(leftValue, rightValue, fixedTolerance);
			});
		}

		#region Fixed Tolerance Comparison

		public static bool IsWithinFixedTolerance(double left, double right, double fixedTolerance) => CompareFixedToleranceValues(left, right, fixedTolerance) != ValueComparisonResult.NotEqual;

		public static bool IsWithinFixedTolerance(long left, long right, double fixedTolerance) => CompareFixedToleranceValues(left, right, fixedTolerance) != ValueComparisonResult.NotEqual;

		public static bool IsWithinFixedTolerance(decimal left, decimal right, double fixedTolerance) => CompareFixedToleranceValues((double)left, (double)right, fixedTolerance) != ValueComparisonResult.NotEqual;

		/// <summary>
		/// Example with a tolerance of 0.5: 10.0 against 10.4 differs by 0.4, so the result is
		/// WithinTolerance; 10.0 against 10.6 differs by 0.6, so it is NotEqual. Unlike the
		/// percentage test, this one is symmetric. For DateTime and TimeSpan the units are ticks,
		/// so a tolerance of 10,000,000 allows one second.
		/// </summary>
		public static ValueComparisonResult CompareFixedToleranceValues(double left, double right, double fixedTolerance)
		{
			if (Math.Abs(left - right) < double.Epsilon)
				return ValueComparisonResult.Equal;

			// As in the percentage test, negating <= makes a NaN difference come out as NotEqual.
			return !(Math.Abs(left - right) <= fixedTolerance) ? ValueComparisonResult.NotEqual : ValueComparisonResult.WithinTolerance;
		}

		#endregion

		/// <summary>
		/// Reads three optional boolean flags from the string-match XML, each defaulting to false,
		/// then hands off to CreateStringComparer. With all flags false, the result behaves like
		/// the ordinal ExactValue string comparison.
		/// </summary>
		private static Func<object, object, ValueComparisonResult> CreateContentMatchComparer(string xmlData)
		{
			var element = XElement.Parse(xmlData);
			var trimSpaces = GetBoolAttributeValue(element, "trimSpaces", false);
			var ignoreCase = GetBoolAttributeValue(element, "ignoreCase", false);
			var ignoreLineEndings = GetBoolAttributeValue(element, "ignoreLineEndings", false);
			return CreateStringComparer(ignoreCase, trimSpaces, ignoreLineEndings);
		}

		/// <summary>
		/// The normalization is chosen once and captured. Each comparison then applies the same
		/// selector to both strings before an Ordinal or OrdinalIgnoreCase equality test.
		/// </summary>
		public static Func<object, object, ValueComparisonResult> CreateStringComparer(bool ignoreCase, bool trimSpaces, bool ignoreLineEndings)
		{
			var comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
			// Identity selector, kept when neither trimSpaces nor ignoreLineEndings is set.
			Func<string, string> selector = input => input;

			// Trimming happens before line endings are normalized. "\r\n" is replaced before a
			// lone "\r" so a Windows break becomes a single "\n": "a\r\nb" becomes "a\nb", not
			// "a\n\nb". Trim also strips leading and trailing line breaks, because they count as
			// whitespace.
			if (trimSpaces && ignoreLineEndings)
				selector = input => input.Trim().Replace("\r\n", "\n").Replace("\r", "\n");
			else if (trimSpaces)
				selector = input => input.Trim();
			else if (ignoreLineEndings)
				selector = input => input.Replace("\r\n", "\n").Replace("\r", "\n");

			// Compare has already turned null and DBNull into a result and converted other inputs
			// to string, so the selector never receives null.
			return (x, y) => CompareBoolean<string>(x, y, (left, right) => string.Equals(selector(left), selector(right), comparison));
		}

		/// <summary>
		/// Returns null when the pair has no table entry, so callers must check before invoking the
		/// result. comparerData is passed on unchanged. Only the tolerance and StringMatch
		/// factories read it, and they need parseable XML; the other factories accept any value,
		/// null included.
		/// </summary>
		public static Func<object, object, ValueComparisonResult> Create(Type compatibleType, ValueComparisonType comparisonType, string comparerData)
		{
			var key = new ComparisonKey(compatibleType, comparisonType);
			Func<string, Func<object, object, ValueComparisonResult>> factoryMethod;

			if (!ValueComparerFactoryMethods.TryGetValue(key, out factoryMethod))
				return null;

			return factoryMethod(comparerData);
		}

		/// <summary>
		/// Turns a yes/no predicate into the three-way result: true maps to Equal and false to
		/// NotEqual. This path never produces WithinTolerance.
		/// </summary>
		private static ValueComparisonResult CompareBoolean<T>(object left, object right, Func<T, T, bool> comparison) => Compare<T>(left, right, (x, y) => comparison(x, y) ? ValueComparisonResult.Equal : ValueComparisonResult.NotEqual);

		/// <summary>
		/// Shared final step for every comparer in the table. Null and DBNull are treated alike:
		/// two missing values are Equal, a single missing value is NotEqual, and the typed
		/// comparison never runs for them.
		/// </summary>
		private static ValueComparisonResult Compare<T>(object left, object right, Func<T, T, ValueComparisonResult> comparison)
		{
			if (left == null || left == DBNull.Value)
			{
				if (right == null || right == DBNull.Value)
					return ValueComparisonResult.Equal;

				return ValueComparisonResult.NotEqual;
			}

			if (right == null || right == DBNull.Value)
				return ValueComparisonResult.NotEqual;

			T typedLeft;
			T typedRight;

			// When both values are already of type T they are unboxed directly. If either one
			// differs, both go through Convert.ChangeType.
			if (left is T && right is T)
			{
				typedLeft = (T)left;
				typedRight = (T)right;
			}
			else
			{
				// The conversion uses the invariant culture, so the string "1.5" becomes the
				// double 1.5 whatever the thread culture is. A boxed int compared under long is
				// widened. A value that cannot convert, such as the int 300 under byte, makes
				// ChangeType throw, and the exception reaches the caller.
				typedLeft = (T)Convert.ChangeType(left, typeof (T), CultureInfo.InvariantCulture);
				typedRight = (T)Convert.ChangeType(right, typeof (T), CultureInfo.InvariantCulture);
			}

			// The typed delegate decides the result alone; for tolerance comparers it may be
			// WithinTolerance as well as Equal or NotEqual.
			return comparison(typedLeft, typedRight);
		}
	}
}
