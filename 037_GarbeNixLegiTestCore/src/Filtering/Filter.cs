/*
 * Wraps a row predicate and applies it to a grid, a data reader, a single row provider or a
 * DataRow. The reader overload returns a FilteringDataReader that filters lazily. The grid
 * overload feeds such a reader into a new Grid.
 */
using System;
using System.Data;
using App.Validation;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Core.Filtering
{
    public class Filter
    {
        #region Fields

        private readonly Func<IRowDataProvider, bool> _filterFunction;

        #endregion

        #region Constructors

        internal Filter(Func<IRowDataProvider, bool> filterFunction)
        {
            if (filterFunction == null)
                throw new ArgumentNullException(nameof(filterFunction));

            _filterFunction = filterFunction;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The grid reader and the filtering reader are both disposed as soon as the Grid
        /// constructor returns, and then the new grid is returned.
        /// </summary>
        public IGrid Apply(IGrid grid)
        {
            if (grid == null)
                throw new ArgumentNullException(nameof(grid));

            using (var gridReader = new GridReader(grid))
            using (var reader = Apply(gridReader))
                return new Grid(reader, false);
        }

        /// <summary>
        /// Nothing is evaluated here: rows are filtered only as the caller calls Read. Disposing
        /// the returned reader also disposes the reader passed in.
        /// </summary>
        public IDataReader Apply(IDataReader reader)
        {
            if (reader == null)
                throw new ArgumentNullException(nameof(reader));

            return new FilteringDataReader(reader, _filterFunction);
        }

        public bool Apply(IRowDataProvider rowData)
        {
            if (rowData == null)
                throw new ArgumentNullException(nameof(rowData));

            return _filterFunction(rowData);
        }

        /// <summary>
        /// Wraps the row so the same predicate can read its columns by name.
        /// </summary>
        public bool Apply(DataRow row)
        {
            if (row == null)
                throw new ArgumentNullException(nameof(row));

            return _filterFunction(new DataRowProvider(row));
        }

        #endregion
    }
}
