/*
 * Bundles the outcome of one SQL execution: the starting context, the timings, the result grids
 * and the database in use at the end. Its derived properties (error state, messages, the limit
 * flag and the summary text) all read from the grids collection and are null-safe. ClearReferences
 * drops every held object. After that, the derived properties return their empty defaults: false,
 * an empty string, or the resource text for zero rows and zero sets.
 */
using BatchRunner;
using GarbeNix.Common.Sql.DataGrid;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// SqlExecutionResult Class.
    /// </summary>
    public class SqlExecutionResult
    {
        #region Fields (4)

        private SqlExecutionTimeSpan _executionTimeSpan;
        private string _finalDatabaseName;
        private DataGridsCollection _gridsCollection;
        private string _initialExecutionContext;

        #endregion Fields

        #region Constructors (1)

        public SqlExecutionResult(string executionContext, SqlExecutionTimeSpan executionTimeSpan, DataGridsCollection gridsCollection, string finalDatabaseName)
        {
            InitialExecutionContext = executionContext;
            ExecutionTimeSpan = executionTimeSpan;
            GridsCollection = gridsCollection;
            FinalDatabaseName = finalDatabaseName;
        }

        #endregion Constructors

        #region Properties (9)

        public SqlExecutionTimeSpan ExecutionTimeSpan
        {
            get { return _executionTimeSpan; }
            private set { _executionTimeSpan = value; }
        }

        public string FinalDatabaseName
        {
            get { return _finalDatabaseName; }
            private set { _finalDatabaseName = value; }
        }

        public DataGridsCollection GridsCollection
        {
            get { return _gridsCollection; }
            private set { _gridsCollection = value; }
        }

        /// <summary>
        /// The result counts as failed only when at least one error was collected. A missing grids
        /// collection means no error.
        /// </summary>
        public bool InError
        {
            get { return GridsCollection != null && GridsCollection.ErrorList.Count > 0; }
        }

        public string InitialExecutionContext
        {
            get { return _initialExecutionContext; }
            private set { _initialExecutionContext = value; }
        }

        public string Messages
        {
            get { return GridsCollection == null ? string.Empty : GridsCollection.Messages; }
        }

        public string MessagesWithInfo
        {
            get { return GridsCollection == null ? string.Empty : GridsCollection.MessagesWithInfo; }
        }

        public bool ResultLimitReached
        {
            get { return GridsCollection != null && GridsCollection.ResultLimitReached; }
        }

        public string ResultsFromSetsText
        {
            // With no grids, a localized zero-rows, zero-sets text is returned rather than an
            // empty string.
            get { return GridsCollection == null ? GridResources.SqlExecutionResult_0Rows0Sets : GridsCollection.ResultsFromSetsText; }
        }

        #endregion Properties

        #region Methods (1)

        // Internal Methods (1) 

        internal void ClearReferences()
        {
            // The final database name is cleared to an empty string, not null, unlike the other
            // references.
            FinalDatabaseName = string.Empty;
            ExecutionTimeSpan = null;
            GridsCollection = null;
            InitialExecutionContext = null;
        }

        #endregion Methods
    }
}
