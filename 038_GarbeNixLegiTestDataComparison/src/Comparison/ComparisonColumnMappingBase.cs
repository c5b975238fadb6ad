using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// A left and a right column compared by a comparison type, with the comparer's XML settings.
    /// </summary>
    public abstract class ComparisonColumnMappingBase : INotifyPropertyChanged, IPairedColumnEntry
    {
        private bool _isInvalid;

        protected ComparisonColumnMappingBase(int leftColumnIndex, int rightColumnIndex, ValueComparisonType comparisonType, string comparerData, string leftColumnName, string rightColumnName)
        {
            LeftColumnIndex = leftColumnIndex;
            RightColumnIndex = rightColumnIndex;
            ComparisonType = comparisonType;
            ComparerData = comparerData;
            LeftColumnName = leftColumnName;
            RightColumnName = rightColumnName;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public int LeftColumnIndex { get; private set; }

        public int RightColumnIndex { get; private set; }

        public ValueComparisonType ComparisonType { get; private set; }

        public string ComparerData { get; private set; }

        public string LeftColumnName { get; private set; }

        public string RightColumnName { get; private set; }

        public bool IsInvalid
        {
            get
            {
                return _isInvalid;
            }
            set
            {
                if (_isInvalid == value)
                {
                    return;
                }

                _isInvalid = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsInvalid"));
            }
        }

        /// <summary>
        /// Creates the comparer for the two columns, or null when no comparer exists for their
        /// common type and this comparison type.
        /// </summary>
        public IValueComparer CreateComparer(IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            Type comparisonType;
            int leftColumnIndex;
            int rightColumnIndex;
            ResolveColumns(leftTypeHandlers, rightTypeHandlers, out leftColumnIndex, out rightColumnIndex, out comparisonType);

            var compare = ValueComparerFactory.Create(comparisonType, ComparisonType, ComparerData);
            return compare == null ? null : new ColumnValueComparer(compare, leftColumnIndex, rightColumnIndex);
        }

        /// <summary>
        /// Finds the columns in the grids' type handlers and the type both are compared as.
        /// </summary>
        protected void ResolveColumns(IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers, out int leftColumnIndex, out int rightColumnIndex, out Type comparisonType)
        {
            if (leftTypeHandlers == null)
            {
                throw new ArgumentNullException("leftTypeHandlers");
            }

            if (rightTypeHandlers == null)
            {
                throw new ArgumentNullException("rightTypeHandlers");
            }

            leftColumnIndex = ColumnMappingRefiner.RefineColumnChoice(LeftColumnIndex, LeftColumnName, leftTypeHandlers);
            rightColumnIndex = ColumnMappingRefiner.RefineColumnChoice(RightColumnIndex, RightColumnName, rightTypeHandlers);

            if (leftColumnIndex < 0 || leftColumnIndex >= leftTypeHandlers.Count)
            {
                throw new ArgumentOutOfRangeException("leftTypeHandlers");
            }

            if (rightColumnIndex < 0 || rightColumnIndex >= rightTypeHandlers.Count)
            {
                throw new ArgumentOutOfRangeException("rightTypeHandlers");
            }

            var leftColumnType = leftTypeHandlers[leftColumnIndex].ColumnType;
            var rightColumnType = rightTypeHandlers[rightColumnIndex].ColumnType;
            comparisonType = TypeCompatibilityMap.GetComparisonType(leftColumnType, rightColumnType);

            if (comparisonType == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, "Could not find a value comparer for the types '{0}' and '{1}'.", leftColumnType.FullName, rightColumnType.FullName));
            }
        }

        private sealed class ColumnValueComparer : IValueComparer
        {
            private readonly Func<object, object, ValueComparisonResult> _compare;
            private readonly int _leftColumnIndex;
            private readonly int _rightColumnIndex;

            public ColumnValueComparer(Func<object, object, ValueComparisonResult> compare, int leftColumnIndex, int rightColumnIndex)
            {
                _compare = compare;
                _leftColumnIndex = leftColumnIndex;
                _rightColumnIndex = rightColumnIndex;
            }

            public ValueComparisonResult Compare(IGridRow leftRow, IGridRow rightRow)
            {
                return _compare(leftRow[_leftColumnIndex], rightRow[_rightColumnIndex]);
            }

            public ValueComparisonResult Compare(object leftValue, object rightValue)
            {
                return _compare(leftValue, rightValue);
            }
        }
    }
}
