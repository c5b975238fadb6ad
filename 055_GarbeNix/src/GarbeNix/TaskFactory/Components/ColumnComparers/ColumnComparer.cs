using System.Data;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    /// <summary>
    /// Base class for comparers. It handles DBNull, and subclasses compare only non-null values.
    /// </summary>
    public abstract class ColumnComparer
    {
        private readonly int _sourceFieldIndex;
        private readonly int _targetFieldIndex;

        protected ColumnComparer(int sourceFieldIndex, int targetFieldIndex)
        {
            _sourceFieldIndex = sourceFieldIndex;
            _targetFieldIndex = targetFieldIndex;
        }

        /// <summary>
        /// Gets the SourceFieldIndex (source row ordinal)
        /// </summary>
        /// <value>The index of the source field.</value>
        public int SourceFieldIndex
        {
            get { return _sourceFieldIndex; }
        }

        /// <summary>
        /// Gets the TargetFieldIndex (target row ordinal)
        /// </summary>
        /// <value>The index of the target field.</value>
        public int TargetFieldIndex
        {
            get { return _targetFieldIndex; }
        }

        /// <summary>
        /// Called only when neither value is DBNull. It returns negative, zero or positive, like
        /// IComparable.
        /// </summary>
        protected abstract int CompareInternal(object sourceValue, object targetValue);

        /// <summary>
        /// Compares the specified rows.
        /// </summary>
        /// <param name="sourceRow">The source row.</param>
        /// <param name="targetRow">The target row.</param>
        /// <returns></returns>
        public int Compare(DataRow sourceRow, DataRow targetRow)
        {
            //Get the data
            object sourceValue = sourceRow[_sourceFieldIndex];
            object targetValue = targetRow[_targetFieldIndex];

            //Null handling
            if (sourceValue is System.DBNull)
            {
                if (targetValue is System.DBNull)
                    return 0; //Both are null
                else
                    return 1; //Only source is null
            }
            else
            {
                if (targetValue is System.DBNull)
                    return -1; //Only target is null
                else
                    return CompareInternal(sourceValue, targetValue);
            }
        }

        /// <summary>
        /// Compares the specified rows.
        /// </summary>
        /// <param name="sourceRow">The source row.</param>
        /// <param name="targetRow">The target row.</param>
        /// <param name="sourceIndex">Index of the source.</param>
        /// <param name="targetIndex">Index of the target.</param>
        /// <returns></returns>
        public int Compare(DataRow sourceRow, DataRow targetRow, int sourceIndex, int targetIndex)
        {
            //Get the data
            object sourceValue = sourceRow[sourceIndex];
            object targetValue = targetRow[targetIndex];

            //Null handling
            if (sourceValue is System.DBNull)
            {
                if (targetValue is System.DBNull)
                    return 0; //Both are null
                else
                    return 1; //Only source is null
            }
            else
            {
                if (targetValue is System.DBNull)
                    return -1; //Only target is null
                else
                    return CompareInternal(sourceValue, targetValue);
            }
        }
    }
}
