using System;
using System.Collections.Generic;
using System.Data;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// Abstract class that provides a common interface for all
    /// of the Column Comparer types.
    /// </summary>
    public abstract class ColumnComparer
    {
        /// <summary>
        /// Column positions of the compared key in the source rows and the target rows.
        /// </summary>
        private readonly int _sourceFieldIndex;
        private readonly int _targetFieldIndex;

        protected ColumnComparer(int sourceFieldIndex, int targetFieldIndex)
        {
            _sourceFieldIndex = sourceFieldIndex;
            _targetFieldIndex = targetFieldIndex;
        }

        /// <summary>
        /// Compares source and target data rows. Should only be used for keys.
        /// </summary>
        /// <param name="sourceRow"></param>
        /// <param name="targetRow"></param>
        /// <returns>-1 if sourceValue is less than targetValue
        /// 0 if sourceValue is equal to targetValue
        /// 1 if sourceValue is greater than targetValue.</returns>
        public int Compare(DataRow sourceRow, DataRow targetRow)
        {
            object sourceValue = sourceRow[_sourceFieldIndex];
            object targetValue = targetRow[_targetFieldIndex];

            if (sourceValue is DBNull)
            {
                if (targetValue is DBNull)
                {
                    return 0;
                }

                return 1;
            }

            if (targetValue is DBNull)
            {
                return -1;
            }

            // Both values are non-null here, and subclasses cast them straight to their type.
            return CompareInternal(sourceValue, targetValue);
        }

        /// <summary>
        /// Compares source and target data rows. Should only be used for keys.
        /// </summary>
        /// <param name="sourceRow"></param>
        /// <param name="targetRow"></param>
        /// <param name="sourceIndex"></param>
        /// <param name="targetIndex"></param>
        /// <returns></returns>
        public int Compare(DataRow sourceRow, DataRow targetRow, int sourceIndex, int targetIndex)
        {
            object sourceValue = sourceRow[sourceIndex];
            object targetValue = targetRow[targetIndex];

            if (sourceValue is DBNull)
            {
                if (targetValue is DBNull)
                {
                    return 0;
                }

                return 1;
            }

            if (targetValue is DBNull)
            {
                return -1;
            }

            return CompareInternal(sourceValue, targetValue);
        }

        public int SourceFieldIndex
        {
            get
            {
                return _sourceFieldIndex;
            }
        }

        public int TargetFieldIndex
        {
            get
            {
                return _targetFieldIndex;
            }
        }

        /// <summary>
        /// Receives two non-DBNull values and returns a negative, zero or positive result, not only
        /// -1, 0 or 1.
        /// </summary>
        protected abstract int CompareInternal(object sourceValue, object targetValue);
    }
}
