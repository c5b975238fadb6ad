/*
 * Sorts DataStoreType values into three overlapping sets: source, strict source and strict target.
 * Each set is a bool table indexed by the enum's integer value and filled once in the static
 * constructor, and the extension methods read those tables.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.SqlEditor.Tokenization.Stores
{
    internal static class DataStoreCategorizer
    {
        private static readonly bool[] SourceTypes;
        private static readonly bool[] StrictSourceTypes;
        private static readonly bool[] StrictTargetTypes;

        /// <summary>
        /// Marks each listed type as true in the table. Listing a type twice has no further effect.
        /// </summary>
        private static void Set(IList<bool> array, params DataStoreType[] dataStoreTypes)
        {
            foreach (var dst in dataStoreTypes)
                array[(int)dst] = true;
        }

        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline",
            Justification = "Much clearer")]
        static DataStoreCategorizer()
        {
            // Each table has 14 entries, so every DataStoreType value looked up must convert to an
            // integer from 0 to 13, or the lookup throws IndexOutOfRangeException.
            SourceTypes = new bool[14];
            StrictSourceTypes = new bool[14];
            StrictTargetTypes = new bool[14];

            // SourceTypes also includes insert, update, delete, OUTPUT INTO and merge targets, so
            // it is broader than StrictSourceTypes. Subqueries and CTE definitions are only in the
            // strict set.
            Set(SourceTypes, DataStoreType.Source, DataStoreType.VirtualSource, DataStoreType.CteReference,
                DataStoreType.InsertTarget, DataStoreType.OutputIntoTarget, DataStoreType.MergeTarget,
                DataStoreType.MergeSource, DataStoreType.UpdateTarget, DataStoreType.DeleteTarget);

            Set(StrictSourceTypes, DataStoreType.Cte, DataStoreType.CteReference, DataStoreType.CteSource,
                DataStoreType.MergeSource, DataStoreType.Source, DataStoreType.VirtualSource, DataStoreType.SubQuery);

            Set(StrictTargetTypes, DataStoreType.DeleteTarget, DataStoreType.ForeignKeyTarget, DataStoreType.InsertTarget,
                DataStoreType.MergeTarget, DataStoreType.UpdateTarget);
        }

        public static bool IsSourceType(this DataStoreType type)
        {
            return SourceTypes[(int)type];
        }

        public static bool IsStrictTargetType(this DataStoreType type)
        {
            return StrictTargetTypes[(int)type];
        }

        public static bool IsStrictSourceType(this DataStoreType type)
        {
            return StrictSourceTypes[(int)type];
        }
    }
}
