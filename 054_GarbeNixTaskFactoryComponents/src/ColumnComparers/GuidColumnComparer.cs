namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Comparer for guid values
    /// </summary>
    public class GuidColumnComparer : NativeTypeColumnComparer
    {
        /// <summary>
        /// The defined sort order of the Sql Server GUID column importance.
        /// </summary>
        private static readonly int[] SqlGuidImportance = new[] { 10, 11, 12, 13, 14, 15, 8, 9, 6, 7, 4, 5, 0, 1, 2, 3 };

        /// <summary>
        /// The defined sort order of the Sort Transform GUID column importance.
        /// </summary>
        private static readonly int[] SortTransformGuidImportance = new[] { 10, 11, 12, 13, 14, 15, 8, 9, 6, 7, 5, 4, 0, 1, 2, 3 };

        /// <summary>
        /// Defines the strategy by which we define the sort order of <see cref="System.Guid"/>. 
        /// Use the <see cref="GuidSortAlgorithm.SqlGuid"/> strategy until you have 2 blessed T-SQL scripts:
        /// 
        /// ORDER BY guidColumn
        /// 
        /// and 
        /// 
        /// ORDER BY guidColumn.ToByteArray().CompareTo(otherGuidColumn.ToByteArray())
        /// </summary>
        public enum GuidSortAlgorithm
        {
            /// <summary>
            ///  The same sort order of the guid column as defined by T-SQL, sorting by the 11th, 12th, 13th, 14th, 15th, 16th, 9th, 10th, 7th, 8th, 5th, 6th, 1st, 2nd, 3rd, 4th group of bytes.
            /// </summary>
            [Description("SQL Server Order By")]
            SqlGuid,

            /// <summary>
            ///  The same sort order of the guid column as defined by the Sort Transform, sorting by the 11th, 12th, 13th, 14th, 15th, 16th, 9th, 10th, 7th, 8th, 6th, 5th, 1st, 2nd, 3rd, 4th group of bytes.
            /// </summary>
            [Description("Sort Transform")]
            SortTransform,

            /// <summary>
            /// Use the .NET default <see cref="Guid"/> sort algorithm. Does not match any known sort algoritm, .e.g. when used in comparing T-SQL or exception logs hev to be careful how to interpret ordering.
            /// </summary>
            [Description(".NET Guid")]
            DotNetGuid
        }

        /// <summary>
        /// Chosen once in the constructor so each comparison avoids switching on the strategy
        /// again.
        /// </summary>
        private readonly Func<Guid, Guid, int> _sortFunction;
        /// <summary>
        /// Comparer for guid values
        /// </summary>
        /// <param name="sourceFieldIndex">The source field index.</param>
        /// <param name="targetFieldIndex">The target field index.</param>
        /// <param name="typeName">Name of the type.</param>
        /// <param name="sortAlgorithm">The sort algorithm to use when comparing guid values.</param>
        public GuidColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName, GuidSortAlgorithm sortAlgorithm = GuidSortAlgorithm.SqlGuid)
            : base(sourceFieldIndex, targetFieldIndex, typeName)
        {
            // An enum value outside the three cases leaves the function null, and the first
            // comparison then throws NullReferenceException.
            switch (sortAlgorithm)
            {
                case GuidSortAlgorithm.DotNetGuid:
                    _sortFunction = (x, y) => x.CompareTo(y);
                    break;
                case GuidSortAlgorithm.SortTransform:
                    _sortFunction = (x, y) => Compare(x, y, SortTransformGuidImportance);
                    break;
                case GuidSortAlgorithm.SqlGuid:
                    _sortFunction = (x, y) => Compare(x, y, SqlGuidImportance);
                    break;
            }
        }

        #region ColumnComparer Implementations
        /// <summary>
        /// Comparison algorithm for guid values, using the sort algorithm chosen at construction
        /// </summary>
        /// <param name="sourceValue">The left hand value of the comparison</param>
        /// <param name="targetValue">The right had value of the comparison</param>
        /// <returns>
        /// The comparison result
        /// </returns>
        protected override int CompareInternal(object sourceValue, object targetValue)
        {
            // The values are unboxed as Guid, so the column must hold Guid objects rather than
            // strings.
            return _sortFunction((Guid) sourceValue, (Guid) targetValue);
        }


        #endregion

        

        /// <summary>
        /// Compares the ToByteArray bytes in the given priority order. With the SQL order, byte 10
        /// is compared first and byte 3 last, so two GUIDs that differ only in byte 0 are ordered
        /// after all of bytes 10 to 15, 8 to 9, 6 to 7 and 4 to 5 tie.
        /// </summary>
        private int Compare(Guid x, Guid y, int[] importance)
        {
            var xbytes = x.ToByteArray();
            var ybytes = y.ToByteArray();

            for (int index = 0; index < importance.Length; index++)
            {
                var i = importance[index];
                // Bytes compare as unsigned values from 0 to 255.
                var comparisonResult = xbytes[i].CompareTo(ybytes[i]);
                if (comparisonResult != 0)
                {
                    return comparisonResult;
                }
            }

            return 0;
        }
    }
}
