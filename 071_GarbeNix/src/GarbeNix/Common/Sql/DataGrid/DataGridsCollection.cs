namespace GarbeNix.Common.Sql.DataGrid
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using BatchRunner;
    using GarbeNix.Common.Sql.Execution;
    using GarbeNix.Common.Sql.Helper;

    /// <summary>
    /// This contains a collection of DataGridRows along with all the metadata around the collection.
    /// </summary>
    public class DataGridsCollection : IEnumerable<DataGridRows>
    {
        private DateTime _completionTime;

        private TimeSpan _executionTime;

        private TimeSpan _networkTime;

        /// <summary>
        /// The total time is stored as given by the caller. It is not computed from execution time
        /// plus network time.
        /// </summary>
        private TimeSpan _totalTime;

        /// <summary>
        /// Both lists are readonly and are emptied in place by Clear, so a reference taken through
        /// ErrorList stays connected to this collection.
        /// </summary>
        private readonly List<SqlExecutionError> errors = new List<SqlExecutionError>();

        private readonly List<DataGridRows> grids = new List<DataGridRows>();

        private string databaseName = string.Empty;

        private string messages = string.Empty;

        private string serverName = string.Empty;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGridsCollection"/> class.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="databaseName">Name of the database.</param>
        public DataGridsCollection(string serverName, string databaseName)
        {
            // A null name is stored as given. The empty-string defaults above only come back
            // through Clear.
            this.databaseName = databaseName;
            this.serverName = serverName;
        }

        /// <summary>
        /// Gets or sets the completion time.
        /// </summary>
        /// <value>The completion time.</value>
        public DateTime CompletionTime
        {
            get
            {
                return this._completionTime;
            }

            set
            {
                this._completionTime = value;
            }
        }

        /// <summary>
        /// Gets the count of grids in the collection.
        /// </summary>
        /// <value>The count.</value>
        public int Count
        {
            get
            {
                return this.grids.Count;
            }
        }

        /// <summary>
        /// Gets the name of the database.
        /// </summary>
        /// <value>The name of the database.</value>
        public string DatabaseName
        {
            get
            {
                return this.databaseName;
            }
        }

        /// <summary>
        /// Gets the error list.
        /// </summary>
        /// <value>The error list.</value>
        public IList<SqlExecutionError> ErrorList
        {
            get
            {
                // Returns the live list. Items added by a caller become part of this collection.
                return this.errors;
            }
        }

        /// <summary>
        /// Gets or sets the execution time.
        /// </summary>
        /// <value>The execution time.</value>
        public TimeSpan ExecutionTime
        {
            get
            {
                return this._executionTime;
            }

            set
            {
                this._executionTime = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [in error].
        /// </summary>
        /// <value><c>true</c> if [in error]; otherwise, <c>false</c>.</value>
        public bool InError { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="DataGridsCollection"/> is multiple result sets.
        /// </summary>
        /// <value><c>true</c> if multiple result sets; otherwise, <c>false</c>.</value>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "Spelling is correct.")]
        public bool IsMulti { get; set; }

        /// <summary>
        /// Gets or sets the messages.
        /// </summary>
        /// <value>The messages.</value>
        public string Messages
        {
            get
            {
                return this.messages;
            }

            set
            {
                this.messages = value;
            }
        }

        /// <summary>
        /// Gets the messages with info.
        /// </summary>
        /// <value>The messages with info.</value>
        public string MessagesWithInfo
        {
            get
            {
                var sb = new StringBuilder();
                // The user messages and their trailing blank line appear only when there are
                // messages.
                if (!string.IsNullOrEmpty(this.messages))
                {
                    sb.AppendLine(this.messages);
                    sb.AppendLine();
                }

                // Format the total execution time
                string formattedExecutionTime = DateTimeFormatter.GetTimeString(this._totalTime, true);

                // Get our completion time in local
                string completionTime = DateTimeFormatter.GetCompletionTimeString(this._completionTime);

                // and now build our details text.
                string formattedText = string.Format(
                    CultureInfo.CurrentCulture,
                    GridResources.DataGridsCollection_ExecutionComplete,
                    formattedExecutionTime,
                    completionTime,
                    this.databaseName);
                // The summary line uses TotalTime. If it was never set, it shows zero, and the
                // completion time shows DateTime.MinValue.
                sb.AppendLine(formattedText);
                sb.AppendLine();

                // Each time is left-padded to 14 characters so the three values line up on the
                // right. Longer strings are not cut.
                string timeBreakdownText = string.Format(
                    CultureInfo.CurrentCulture,
                    GridResources.DataGridsCollection_TimeBreakdown,
                    DateTimeFormatter.GetTimeString(this._executionTime, true).PadLeft(14),
                    DateTimeFormatter.GetTimeString(this._networkTime, true).PadLeft(14),
                    DateTimeFormatter.GetTimeString(this._totalTime, true).PadLeft(14));
                sb.AppendLine(timeBreakdownText);
                sb.AppendLine();

                sb.AppendLine(this.ResultsFromSetsText);

                // The warning is added when at least one grid hit the configured row limit.
                if (this.ResultLimitReached)
                {
                    sb.AppendLine();
                    sb.AppendLine(GridResources.DataGridsCollection_WARNING__The_rows_returned_for_one_or_more_result_sets_were_limited_by_the_configured_limit_);
                }

                return sb.ToString();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the network transmission time.
        /// </summary>
        /// <value>The execution time.</value>
        public TimeSpan NetworkTime
        {
            get
            {
                return this._networkTime;
            }

            set
            {
                this._networkTime = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether [result limit reached].
        /// </summary>
        /// <value><c>true</c> if [result limit reached]; otherwise, <c>false</c>.</value>
        public bool ResultLimitReached
        {
            get
            {
                // Returns false when there are no grids.
                return this.grids.Any(dgr => dgr.ResultLimitReached);
            }
        }

        /// <summary>
        /// Gets the results from sets text.
        /// </summary>
        /// <value>The results from sets text.</value>
        public string ResultsFromSetsText
        {
            get
            {
                int numberOfSets = this.grids.Count;
                // Row counts are summed as long. With no grids, both totals are 0.
                long numberOfRows = this.grids.Sum(x => x.RowCount);
                // "N0" groups digits by the current culture and drops decimals; for example, 1250
                // prints as "1,250" under en-US.
                return string.Format(
                    CultureInfo.CurrentCulture,
                    GridResources.DataGridsCollection_XRowsFromYSets,
                    numberOfRows.ToString("N0", CultureInfo.CurrentCulture),
                    numberOfSets);
            }
        }

        /// <summary>
        /// Gets the name of the server.
        /// </summary>
        /// <value>The name of the server.</value>
        public string ServerName
        {
            get
            {
                return this.serverName;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the total time.
        /// </summary>
        /// <value>The execution time.</value>
        public TimeSpan TotalTime
        {
            get
            {
                return this._totalTime;
            }

            set
            {
                this._totalTime = value;
            }
        }

        /// <summary>
        /// Gets the <see cref="DataGridRows"/> with the specified index.
        /// </summary>
        /// <value></value>
        public DataGridRows this[int index]
        {
            get
            {
                return this.grids[index];
            }
        }

        /// <summary>
        /// Adds the errors if there where any found
        /// </summary>
        /// <param name="errors">The errors.</param>
        public void AddErrors(IEnumerable<SqlExecutionError> errors)
        {
            // A null sequence throws ArgumentNullException. Duplicate errors are kept.
            this.errors.AddRange(errors);
        }

        /// <summary>
        /// Adds the grid.
        /// </summary>
        /// <param name="grid">The grid.</param>
        public void AddGrid(DataGridRows grid)
        {
            // Grids are kept in the order they are added. The indexer and enumeration follow that
            // order.
            this.grids.Add(grid);
        }

        /// <summary>
        /// Clears all of the data.
        /// </summary>
        public void Clear()
        {
            // Only text, grids and errors are reset. The times, InError and IsMulti keep their
            // values.
            this.messages = string.Empty;
            this.databaseName = string.Empty;
            this.serverName = string.Empty;
            this.grids.Clear();
            this.errors.Clear();
        }

        #region IEnumerable<DataGridRows> Members

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.</returns>
        IEnumerator<DataGridRows> IEnumerable<DataGridRows>.GetEnumerator()
        {
            return this.grids.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator GetEnumerator()
        {
            // Both enumerators walk the same list. Adding a grid or calling Clear while
            // enumerating throws InvalidOperationException.
            return this.grids.GetEnumerator();
        }

        #endregion
    }
}
