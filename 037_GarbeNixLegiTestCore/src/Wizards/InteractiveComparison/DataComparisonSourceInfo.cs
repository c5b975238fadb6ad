using System;
using System.Collections.Generic;
using System.Linq;

using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// Holds information about what is supplying either expected or actual.
    /// </summary>
    public class DataComparisonSourceInfo
    {
        private IEnumerable<GridColumn> _columns = null;

        private string _query = null;

        private ITestStepAction _action;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataComparisonSourceInfo"/> class.
        /// </summary>
        /// <param name="columns">The columns.</param>
        /// <param name="query">The query.</param>
        /// <param name="connectionId">The connection unique id.</param>
        public DataComparisonSourceInfo(IEnumerable<GridColumn> columns, string query, Guid connectionId)
        {
            // Columns are copied into a list once; null becomes an empty list, so Columns is never
            // null straight after construction, though the setter still accepts null.
            var columnsList = columns != null ? columns.ToList() : null;
            if (columnsList == null)
            {
                columnsList = new List<GridColumn>();
            }

            Columns = columnsList;
            // The query is kept as given and may be null.
            Query = query;
            ConnectionId = connectionId;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataComparisonSourceInfo"/> class.
        /// </summary>
        /// <param name="columns">The columns.</param>
        /// <param name="query">The query.</param>
        /// <param name="connection">The connection.</param>
        public DataComparisonSourceInfo(
            IEnumerable<GridColumn> columns, string query, ConnectionWrapper connection) : this(columns, query, Guid.Empty)
        {
            // The chained constructor has already stored Guid.Empty; this overwrites it with the
            // wrapper's asset id, so a null wrapper leaves ConnectionId empty and Connection null.
            ConnectionId = connection == null ? Guid.Empty : connection.ConnectionAssetId;
            // ConnectionId is a copy; changing Connection afterwards does not update it.
            Connection = connection;
        }

        /// <summary>
        /// Gets or sets the columns.
        /// </summary>
        /// <value>The columns.</value>
        public IEnumerable<GridColumn> Columns
        {
            get
            {
                return _columns;
            }

            set
            {
                _columns = value;
            }
        }

        /// <summary>
        /// Gets or sets the unique id for the query source [if there is one].
        /// </summary>
        /// <value>The unique id.</value>
        public Guid QueryId { get; set; }

        /// <summary>
        /// Gets or sets the query.
        /// </summary>
        /// <value>The query.</value>
        public string Query
        {
            get
            {
                return _query;
            }

            set
            {
                _query = value;
            }
        }

        /// <summary>
        /// Gets or sets the connection unique id.
        /// </summary>
        /// <value>The connection id.</value>
        public Guid ConnectionId { get; set; }

        /// <summary>
        /// Gets or sets the connection.
        /// </summary>
        /// <value>The connection.</value>
        public ConnectionWrapper Connection { get; set; }

        /// <summary>
        /// Gets or sets the action.
        /// </summary>
        /// <value>The action.</value>
        public ITestStepAction Action
        {
            get
            {
                return _action;
            }

            set
            {
                _action = value;
            }
        }
    }
}
