/*
 * Chooses a ColumnComparer subclass for a pair of column type names and row ordinals.
 * CreateComparer checks both names, then sends names that are equal ignoring case to
 * CreateFromType and differing names to CreateComparerBetweenDifferentTypes, which first asks
 * TypeCompatibilityMap whether the pair may be compared. Name matching is case-insensitive
 * throughout, and a name with no matching comparer ends in InvalidOperationException rather than a
 * null result.
 */
using System;
using System.ComponentModel;
using GarbeNix.TaskFactory.Components.ColumnComparers.Compatibility;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// Factory for building new ColumnComparer objects based upon column data type
    /// </summary>
    [Localizable(false)]
    public static class ColumnComparerFactory
    {
        #region Public Static Methods

        /// <summary>
        /// Creates a new ColumnComparer object.  By default the GuidSortAlgorithm.SqlGuid is used for GUID comparisons.
        /// </summary>
        /// <param name="sourceType">The source type.</param>
        /// <param name="targetType">The target type.</param>
        /// <returns>ColumnComparer object</returns>
        public static ColumnComparer CreateComparer(
            string sourceType,
            string targetType,
            int sourceColumnIndex,
            int targetColumnIndex)
        {
            // Fixes the GUID ordering to SqlGuid; the algorithm only matters when both names are
            // guid, since the differing-type path never receives it.
            return CreateComparer(sourceType, targetType, sourceColumnIndex, targetColumnIndex, GuidColumnComparer.GuidSortAlgorithm.SqlGuid);
        }

        /// <summary>
        /// Creates a new ColumnComparer object.
        /// </summary>
        /// <param name="sourceType">The source type.</param>
        /// <param name="targetType">The target type.</param>
        /// <returns>ColumnComparer object.</returns>
        public static ColumnComparer CreateComparer(
            string sourceType,
            string targetType,
            int sourceColumnIndex,
            int targetColumnIndex,
            GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            // Both names are checked first, so a null name throws ArgumentNullException here
            // instead of a NullReferenceException later from Equals or ToLowerInvariant.
            if (sourceType == null)
                throw new ArgumentNullException(@"sourceType");

            if (targetType == null)
                throw new ArgumentNullException(@"targetType");

            // Example: "Int32" and "int32" count as equal here and take the same-type path.
            if (string.Equals(sourceType, targetType, StringComparison.OrdinalIgnoreCase))
            {
                return CreateFromType(sourceColumnIndex, targetColumnIndex, sourceType, guidSortAlgorithm);
            }

            //Types are not the same, we need to find a ColumnComparer that can handle them
            return CreateComparerBetweenDifferentTypes(sourceColumnIndex, targetColumnIndex, sourceType, targetType);


        }

        #endregion

        #region Private Static Methods

        /// <summary>
        /// Picks the comparer from the source type alone and hands the target type name on as
        /// typeName; for example, if the map accepts int32 against int64, the result is an
        /// IntColumnComparer given typeName "int64".
        /// </summary>
        private static ColumnComparer CreateComparerBetweenDifferentTypes(
            int sourceColumnIndex,
            int targetColumnIndex,
            string sourceType,
            string targetType)
        {

            // The compatibility map is consulted before the switch, so an incompatible pair throws
            // here even when the source type has a case below.
            if (TypeCompatibilityMap.Instance.TypesAreCompatible(sourceType, targetType) == false)
                throw new InvalidOperationException(
                    "Types " + sourceType + " and " + targetType + " are not compatible for comparison purposes.");

            // Only CLR-style names match here: int32, int64 and int16 but not the int and long
            // aliases that CreateFromType accepts, and guid and the binary names have no case, so
            // they fall to the default and throw.
            switch (sourceType.ToLowerInvariant())
            {
                case @"int32":
                    return new IntColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"int64":
                    return new LongColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"datetime":
                    return new DateTimeColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"decimal":
                    return new DecimalColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case "byte":
                    return new ByteColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case "boolean":
                    return new BooleanColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"char":
                    return new CharColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"double":
                    return new DoubleColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"int16":
                    return new ShortColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                case @"string":
                    return new StringColumnComparer(sourceColumnIndex, targetColumnIndex, targetType);

                default:
                    throw new InvalidOperationException(
                        "Could not find a compatibility ColumnComparer object for the types " + sourceType + " and " + targetType);
            }
        }

        /// <summary>
        /// Tests the shared type name against each supported name in turn and returns on the first
        /// match; guid is the only type that receives the sort algorithm.
        /// </summary>
        private static ColumnComparer CreateFromType(
            int sourceColumnIndex,
            int targetColumnIndex,
            string type,
            GuidColumnComparer.GuidSortAlgorithm guidSortAlgorithm)
        {
            if(type.Equals(@"byte", StringComparison.OrdinalIgnoreCase)) 
                return new ByteColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            // The four binary-like names share ByteArrayColumnComparer, which orders by length
            // before content.
            if (type.Equals(@"binary", StringComparison.OrdinalIgnoreCase)
                || type.Equals(@"varbinary", StringComparison.OrdinalIgnoreCase)
                || type.Equals(@"timestamp", StringComparison.OrdinalIgnoreCase)
                || type.Equals(@"image", StringComparison.OrdinalIgnoreCase))
                return new ByteArrayColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if(type.Equals(@"boolean", StringComparison.OrdinalIgnoreCase))
                return new BooleanColumnComparer(sourceColumnIndex, targetColumnIndex, type);
            
            if(type.Equals(@"char", StringComparison.OrdinalIgnoreCase))
                return new CharColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if (type.Equals(@"datetime", StringComparison.OrdinalIgnoreCase))
                return new DateTimeColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if(type.Equals(@"decimal", StringComparison.OrdinalIgnoreCase))
                return new DecimalColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if(type.Equals(@"double", StringComparison.OrdinalIgnoreCase))
                return new DoubleColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if(type.Equals(@"int16", StringComparison.OrdinalIgnoreCase))
                return new ShortColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            // Both the short alias and the CLR name give the same comparer; long and int64 below
            // work the same way.
            if(type.Equals(@"int", StringComparison.OrdinalIgnoreCase) || type.Equals(@"int32", StringComparison.OrdinalIgnoreCase))
                return new IntColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if(type.Equals(@"long", StringComparison.OrdinalIgnoreCase) || type.Equals(@"int64", StringComparison.OrdinalIgnoreCase))
                return new LongColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            if(type.Equals(@"guid", StringComparison.OrdinalIgnoreCase))
                return new GuidColumnComparer(sourceColumnIndex, targetColumnIndex, type, guidSortAlgorithm);

            if(type.Equals(@"string", StringComparison.OrdinalIgnoreCase))
                return new StringColumnComparer(sourceColumnIndex, targetColumnIndex, type);

            // Reached for any name not matched above, for example nvarchar or bigint.
            throw new InvalidOperationException("Could not find a ColumnComparer object for the type " + type);
        }

        #endregion

        #region Compatibility Comparers

        /// <summary>
        /// Reports whether a name is one of the SQL Server type names listed below, matched after
        /// lowercasing; anything else, such as varbinary, gives false, and a null name throws from
        /// ToLowerInvariant.
        /// </summary>
        internal static bool IsKnownSqlType(string typeName)
        {
            switch (typeName.ToLowerInvariant())
            {
                case @"bigint":
                case @"bit":
                case @"char":
                case @"date":
                case @"datetime":
                case @"datetime2":
                case @"datetimeoffset":
                case @"decimal":
                case @"float":
                case @"int":
                case @"money":
                case @"nchar":
                case @"numeric":
                case @"nvarchar":
                case @"real":
                case @"smalldatetime":
                case @"smallint":
                case @"smallmoney":
                case @"time":
                case @"tinyint":
                case @"uniqueidentifier":
                case @"varchar":
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Unlike the other creators, takes one column index rather than separate source and target
        /// ordinals.
        /// </summary>
        internal static ColumnComparer CreateInvariantStringComparer(int index)
        {
            return new InvariantStringColumnComparer(index);
        }
        #endregion

    }
}
