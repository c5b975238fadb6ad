/*
 * Answers whether a value of one named primitive type may be matched against another, using a
 * fixed table built once in the private constructor of a process-wide singleton. Names are
 * compared ignoring case: identical names always pass, even names missing from the table, and
 * otherwise the source name selects a list of accepted target names. The table is directional, so
 * a pair can pass one way and fail the other; nothing changes it after construction.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	[Localizable(false)]
	public sealed class TypeCompatibilityMap
	{
		private const string Byte = "byte";
		private const string Boolean = "boolean";
		private const string Char = "char";
		private const string DateTime = "datetime";
		private const string String = "string";
		private const string Decimal = "decimal";
		private const string Double = "double";
		private const string Int16 = "int16";
		private const string Int32 = "int32";
		private const string Int64 = "int64";
		private const string SByte = "sbyte";
		private const string Single = "single";
		private const string UInt32 = "uint32";
		private const string UInt64 = "uint64";
		private const string UInt16 = "uint16";

		/// <summary>
		/// Keys use the dictionary's default case-sensitive comparer, which is why
		/// TypesAreCompatible lowercases the source name before lookup; every key constant is
		/// already lowercase.
		/// </summary>
		private readonly Dictionary<String, List<string>> compatabilityMap = new Dictionary<string, List<string>>();

		private static readonly object _lock = new object();
		/// <summary>
		/// Built eagerly by the static initializer, so InitializeMap runs once before any caller
		/// can reach Instance.
		/// </summary>
		private static readonly TypeCompatibilityMap instance = new TypeCompatibilityMap();

		public static TypeCompatibilityMap Instance
		{
			get
			{
				lock (_lock)
				{
					return instance;
				}
			}
		}

		/// <summary>
		/// Example: ("Int32", "int64") fails the equality check, lowercases to "int32", finds that
		/// list and returns true because "int64" is in it.
		/// </summary>
		public bool TypesAreCompatible(String sourceTypeName, String targetTypeName)
		{
			if (sourceTypeName == null)
			{
				throw new ArgumentNullException("sourceTypeName");
			}

			if (targetTypeName == null)
			{
				throw new ArgumentNullException("targetTypeName");
			}
			if (sourceTypeName.Equals(targetTypeName, StringComparison.OrdinalIgnoreCase))
			{
				return true;
			}

			// Only the source is lowercased; the target is matched with OrdinalIgnoreCase below,
			// so its case never matters.
			sourceTypeName = sourceTypeName.ToLowerInvariant();
			List<string> compatibleTypes;
			// A source name with no entry, such as "guid" against "string", returns false rather
			// than throwing.
			if (compatabilityMap.TryGetValue(sourceTypeName, out compatibleTypes) == false)
			{
				return false;
			}

			return compatibleTypes.Any(compatibleType => targetTypeName.Equals(compatibleType, StringComparison.OrdinalIgnoreCase));
		}

		private TypeCompatibilityMap()
		{
			InitializeMap();
		}

		/// <summary>
		/// Each key gets its own new list, so no list is shared between entries; Add would throw on
		/// a repeated key, and each constant is added once.
		/// </summary>
		private void InitializeMap()
		{
			var compatibleTypes = new List<string>
									{
										Byte,
										Decimal,
										Double,
										Int16,
										Int32,
										Int64,
										SByte,
										Single,
										UInt32,
										UInt64,
										UInt16
									};
			// Boolean accepts every numeric name but not char or string.
			compatabilityMap.Add(Boolean, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Char,
									Decimal,
									Double,
									Int16,
									Int32,
									Int64,
									SByte,
									Single,
									UInt32,
									UInt64,
									UInt16
								};
			compatabilityMap.Add(Byte, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Byte,
									Int16,
									Int32,
									Int64,
									SByte,
									UInt32,
									UInt64,
									UInt16
								};
			// Char accepts only integer types, not boolean, decimal or the floating-point ones.
			compatabilityMap.Add(Char, compatibleTypes);

			compatibleTypes = new List<string>();
			// Datetime maps to an empty list, so it matches only itself; ("datetime", "string") is
			// false even though ("string", "datetime") is true.
			compatabilityMap.Add(DateTime, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Decimal,
									Double,
									Int16,
									Int32,
									Int64,
									SByte,
									Single,
									UInt32,
									UInt64,
									UInt16
								};
			compatabilityMap.Add(Decimal, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Decimal,
									Int16,
									Int32,
									Int64,
									SByte,
									Single,
									UInt32,
									UInt64,
									UInt16
								};
			compatabilityMap.Add(Double, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int32,
									Int64,
									SByte,
									Single,
									UInt16,
									UInt32,
									UInt64
								};
			compatabilityMap.Add(Int16, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int16,
									Int64,
									SByte,
									Single,
									UInt16,
									UInt32,
									UInt64
								};
			compatabilityMap.Add(Int32, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt16,
									UInt32,
									UInt64
								};
			compatabilityMap.Add(Int64, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt16,
									UInt32,
									UInt64
								};
			compatabilityMap.Add(SByte, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt16,
									UInt32,
									UInt64
								};
			// Single omits char and int64, so ("single", "int64") is false while ("int64",
			// "single") is true.
			compatabilityMap.Add(Single, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									DateTime,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt16,
									UInt32,
									UInt64
								};
			// String is the only source whose list includes datetime; no list contains string, so
			// ("int32", "string") returns false, and int64 is absent here too.
			compatabilityMap.Add(String, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt16,
									UInt64
								};
			compatabilityMap.Add(UInt32, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt32,
									UInt64
								};
			compatabilityMap.Add(UInt16, compatibleTypes);

			compatibleTypes = new List<string>
								{
									Boolean,
									Byte,
									Char,
									Decimal,
									Double,
									Int16,
									Int32,
									SByte,
									Single,
									UInt16,
									UInt32
								};
			// Like the uint32 and uint16 lists, this one leaves out int64, so ("uint64", "int64")
			// returns false.
			compatabilityMap.Add(UInt64, compatibleTypes);

		}
	}
}
