/*
 * Gives carbon objects a unique name kept as a property under a reserved key, and falls back to
 * the plain object name when that key is absent. Setting the index briefly decompresses the
 * properties if they were compressed, writes the value, then compresses them again. The selector
 * helper formats the stored name into a bracketed match expression on that key.
 */
#region Using Directives

using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;

#endregion

namespace CarbonComparison
{
	static class ObjectUniqueNameExtensions
	{
		internal const string UniqueNameKey = "$CarbonObjectUniqueName";
		internal const string UniqueNameSelectorFormat = @"[@$CarbonObjectUniqueName == ""{0}""]";

		/// <summary>
		/// Gets the object id that uniquely identifies this object.
		/// </summary>
		/// <param name="object">The object.</param>
		/// <returns>A <see cref="string"/>.</returns>
		public static string GetUniqueName(this ICarbonObject @object)
		{
			if (!@object.Properties.HasProperty(UniqueNameKey))
				return @object.ObjectName;

			return @object.Properties.GetString(UniqueNameKey);
		}

		public static void SetUniqueObjectIndex(this ICarbonObject @object, int index)
		{
			bool isCompressed = @object.Properties.IsCompressed;
			if (isCompressed)
				@object.DecompressProperties();

			// For example, ObjectName "Row" with index 3 stores "Row.3".
			@object.Properties.Set(UniqueNameKey, @object.ObjectName + "." + index);

			if (isCompressed)
				@object.CompressProperties();
		}

		public static string GetUniqueNameSelector(this ICarbonObject @object)
		{
			// Returns an empty string when no unique name was ever set, so there is no selector on
			// the plain name.
			return !@object.Properties.HasProperty(UniqueNameKey)
					   ? string.Empty
					   : string.Format(
						   CultureInfo.InvariantCulture,
						   UniqueNameSelectorFormat,
						   @object.Properties.GetString(UniqueNameKey));
		}
	}
}
