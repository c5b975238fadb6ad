namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System;
    using System.ComponentModel;
    using GarbeNix.TaskFactory.Components.ColumnComparers.Compatibility;

    /// <summary>
    /// Creates comparers between columns
    /// </summary>
    [Localizable(false)]
    public static class ColumnComparerFactory
    {
        /// <summary>
        /// Creates a comparer between two columns
        /// </summary>
        /// <param name="sourceType">The type of the first column</param>
        /// <param name="targetType">The type of the second column</param>
        /// <param name="sourceColumnIndex">The index of the first column</param>
        /// <param name="targetColumnIndex">The index of the second column.</param>
        /// <returns>An object which allows comparing between two data fields</returns>
        public static ColumnComparer CreateComparer(string sourceType, string targetType,
                                                    int sourceColumnIndex, int targetColumnIndex)
        {
            // Callers that pass no GUID strategy get the SQL Server ORDER BY ordering, so sorted
            // inputs from T-SQL and this comparer agree by default.
            return CreateComparer(sourceType, targetType, sourceColumnIndex, targetColumnIndex, GuidColumnComparer.GuidSortAlgorithm.SqlGuid);
        }

        /// <summary>
        /// Creates a comparer between two columns
        /// </summary>
        /// <param name="sourceType">The type of the first column</param>
        /// <param name="targetType">The type of the second column</param>
        /// <param name="sourceColumnIndex">The index of the first column</param>
        /// <param name="targetColumnIndex">The index of the second column</param>
        /// <param name="guidSortAlgorithm">The strategy by which we sort guids</param>
        /// <returns>An object which allows comparing between two data fields</returns>
        public static ColumnComparer CreateComparer(string sourceType, string targetType,
                                                    int sourceColumnIndex, int targetColumnIndex, GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            // Both type names are checked here because the later steps call string methods on them
            // and would otherwise fail with a less useful NullReferenceException.
            if (sourceType == null)
            {
                throw new ArgumentNullException("sourceType");
            }

            if (targetType == null)
            {
                throw new ArgumentNullException("targetType");
            }

            // The index arguments are passed in a different order from this method's own
            // parameters; the helper takes indices first, then type names.
            return GetNativeColumnComparer(sourceColumnIndex, targetColumnIndex, sourceType, targetType, guidSortAlgorithm);
        }

        #region Creation Methods

        /// <summary>
        /// Creates a native ColumnComparer for the a certain type
        /// </summary>
        /// <param name="sourceColumnIndex">The index of the sourceType column</param>
        /// <param name="targetColumnIndex">The index of the targetType column</param>
        /// <param name="sourceTypeName">The name of the sourceType type</param>
        /// <param name="targetTypeName">The name of the targetType type</param>
        /// <param name="guidSortAlgorithm">The strategy by which we sort guids</param>
        private static ColumnComparer GetNativeColumnComparer(int sourceColumnIndex, int targetColumnIndex, string sourceTypeName, string targetTypeName, GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            // Type names are matched case-insensitively, so "Int32" and "int32" take the same-type
            // path and never reach the compatibility map.
            if (!string.Equals(sourceTypeName, targetTypeName, StringComparison.OrdinalIgnoreCase))
            {
                // Mixed types are handled by a comparer chosen from the source type alone, with
                // the target type name passed along.
                return GetCompatibilityColumnComparer(sourceColumnIndex, targetColumnIndex, sourceTypeName, targetTypeName);
            }

            return GetEqualNativeTypeColumnComparer(sourceColumnIndex, targetColumnIndex, sourceTypeName, guidSortAlgorithm);
        }

        /// <summary>
        /// Gets the compatibility broker.
        /// </summary>
        /// <param name="sourceColumnIndex">The index of the sourceType column.</param>
        /// <param name="targetColumnIndex">The index of the targetType column.</param>
        /// <param name="sourceTypeName">The name of the sourceType type.</param>
        /// <param name="targetTypeName">The name of the targetType type.</param>
        private static ColumnComparer GetCompatibilityColumnComparer(int sourceColumnIndex, int targetColumnIndex, string sourceTypeName, string targetTypeName)
        {
            // The compatibility map is directional, so swapping source and target can turn an
            // accepted pair into this exception.
            if (!TypeCompatibilityMap.Instance.TypesAreCompatible(sourceTypeName, targetTypeName))
            {
                throw new InvalidOperationException("Types " + sourceTypeName + " and " + targetTypeName + " are not compatible for comparison purposes.");
            }

            // Only these source types have a mixed-type comparer; a compatible pair such as sbyte
            // or single as source still ends in the default exception.
            switch (sourceTypeName.ToLowerInvariant())
            {
                case "byte":
                    return new ByteColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "char":
                    return new CharColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "boolean":
                    return new BooleanColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "datetime":
                    return new DateTimeColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "decimal":
                    return new DecimalColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "double":
                    return new DoubleColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "int16":
                    return new ShortColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "int32":
                    return new IntColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "int64":
                    return new LongColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                case "string":
                    return new StringColumnComparer(sourceColumnIndex, targetColumnIndex, targetTypeName);
                default:
                    // The message names both types so the failing column pair can be traced from
                    // the error alone.
                    throw new InvalidOperationException("Could not find a compatibility ColumnComparer object for the types "
                                                        + sourceTypeName + " and " + targetTypeName);
            }
        }

        /// <summary>
        /// Gets the equal native type column comparer.
        /// </summary>
        /// <param name="sourceColumnIndex">The index of the sourceType column.</param>
        /// <param name="targetColumnIndex">The index of the targetType column.</param>
        /// <param name="typeName">Name of the type.</param>
        /// <param name="guidSortAlgorithm">The strategy by which we sort guids</param>
        private static ColumnComparer GetEqualNativeTypeColumnComparer(int sourceColumnIndex, int targetColumnIndex, string typeName, GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            // The names below are tested in sequence and the first match wins; aliases such as
            // "int" and "int32" map to the same comparer.
            if (typeName.Equals("byte", StringComparison.OrdinalIgnoreCase))
            {
                return new ByteColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            // These four names are stored as byte arrays and share one comparer.
            if (typeName.Equals("binary", StringComparison.OrdinalIgnoreCase) ||
                typeName.Equals("varbinary", StringComparison.OrdinalIgnoreCase) ||
                typeName.Equals("timestamp", StringComparison.OrdinalIgnoreCase) ||
                typeName.Equals("image", StringComparison.OrdinalIgnoreCase))
            {
                return new ByteArrayColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("boolean", StringComparison.OrdinalIgnoreCase))
            {
                return new BooleanColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("char", StringComparison.OrdinalIgnoreCase))
            {
                return new CharColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("datetime", StringComparison.OrdinalIgnoreCase))
            {
                return new DateTimeColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("decimal", StringComparison.OrdinalIgnoreCase))
            {
                return new DecimalColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("double", StringComparison.OrdinalIgnoreCase))
            {
                return new DoubleColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            // "int" and "int32" are both accepted so SQL-style and .NET-style names give the same
            // result.
            if (typeName.Equals("int", StringComparison.OrdinalIgnoreCase) || typeName.Equals("int32", StringComparison.OrdinalIgnoreCase))
            {
                return new IntColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("int16", StringComparison.OrdinalIgnoreCase))
            {
                return new ShortColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            if (typeName.Equals("long", StringComparison.OrdinalIgnoreCase) || typeName.Equals("int64", StringComparison.OrdinalIgnoreCase))
            {
                return new LongColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            // The GUID strategy only takes effect here; every other type ignores it.
            if (typeName.Equals("guid", StringComparison.OrdinalIgnoreCase))
            {
                return new GuidColumnComparer(sourceColumnIndex, targetColumnIndex, typeName, guidSortAlgorithm);
            }

            if (typeName.Equals("string", StringComparison.OrdinalIgnoreCase))
            {
                return new StringColumnComparer(sourceColumnIndex, targetColumnIndex, typeName);
            }

            // Names not listed above, including "single" and "timespan", throw even when
            // both columns have the same type.
            throw new InvalidOperationException("Could not find a ColumnComparer object for the type " + typeName);
        }


        /// <summary>
        /// Returns whether a certain is natively indexable
        /// </summary>
        /// <param name="typeName">The name of the type</param>
        /// <returns>true, if its type is indexable, false otherwise</returns>
        internal static bool TypeIsIndexable(string typeName)
        {
            // These are SQL Server type names, unlike the .NET-style names used by the factories
            // above, and the match ignores case. A null typeName throws NullReferenceException.
            return typeName.Equals("bigint", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("bit", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("char", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("date", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("datetime", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("datetime2", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("datetimeoffset", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("decimal", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("float", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("int", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("money", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("nchar", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("numeric", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("nvarchar", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("real", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("smalldatetime", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("smallint", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("smallmoney", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("time", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("tinyint", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("uniqueidentifier", StringComparison.OrdinalIgnoreCase) ||
                   typeName.Equals("varchar", StringComparison.OrdinalIgnoreCase);
        }

        #endregion


        /// <summary>
        /// Builds a comparer that reads the same column index from both rows and compares
        /// ordinally.
        /// </summary>
        internal static ColumnComparer CreateComparer(int i)
        {
            return new InvariantStringColumnComparer(i);
        }
    }
}
