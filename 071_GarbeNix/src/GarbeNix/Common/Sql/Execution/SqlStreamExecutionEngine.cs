namespace GarbeNix.Common.Sql.Execution
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Data.SqlClient;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Threading;
    using Batching;
    using BatchRunner;
    using DataGrid;
    using Helper;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// This class encapsulates the engine for executing tsql queries, stream style.
    /// </summary>
    [Localizable(false)]
    public class SqlStreamExecutionEngine
    {
        /// <summary>
        /// Flag indicating external cancellation request.
        /// </summary>
        private bool _cancelling;

        /// <summary>
        /// Current execution status
        /// </summary>
        private SqlExecutionStatus _executionStatus = SqlExecutionStatus.Idle;

        /// <summary>
        /// Holds the exception thrown in last execution (if any)
        /// </summary>
        private Exception _lastExecutionFailure;

        /// <summary>
        /// Flag holding decision about whether to start executing further 
        /// after some batch returns error(s).
        /// </summary>
        private bool _stopAfterFirstBatchError;

        /// <summary>
        /// Holds the reference to the current execution thread.
        /// </summary>
        private Thread _threadExecute;

        /// <summary>
        /// This event is fired before each batch starts executing
        /// </summary>
        public event EventHandler<BatchStartingEvent> BatchStarting;

        /// <summary>
        /// This event is fired after an execution request gets aborted
        /// </summary>
        public event EventHandler<EventArgs> ExecutionAborted;

        /// <summary>
        /// This event is fired after execution completes
        /// </summary>
        public event EventHandler<EventArgs> ExecutionComplete;

        /// <summary>
        /// This event is fired when execution fails for some reason
        /// </summary>
        public event EventHandler<EventArgs> ExecutionFailed;

        /// <summary>
        /// This event fires after the execution status has changed
        /// </summary>
        public event EventHandler<EventArgs> ExecutionStatusChanged;

        /// <summary>
        /// This event fires after rows are returned
        /// </summary>
        public event EventHandler<Events.RowsReturnedEvent> RowsReturned;

        /// <summary>
        /// Synchronization object to facilitate concurrent execution.
        /// </summary>
        private readonly object _syncObject = new object();

        /// <summary>
        /// Gets or sets the batch separator.
        /// </summary>
        /// <value>The batch separator.</value>
        public string BatchSeparator
        {
            get
            {
                return _batchSeparator;
            }

            set
            {
                // A null or empty separator is rejected, since the parser needs a separator to
                // split batches. The default is "GO".
                if (string.IsNullOrEmpty(value))
                {
                    throw new ArgumentException(
                        "BatchSeparator cannot be null or empty.", 
                        "value");
                }
                else
                {
                    _batchSeparator = value;
                }
            }
        }

        /// <summary>
        /// Holds the batch separator.
        /// </summary>
        private string _batchSeparator = "GO";

        /// <summary>
        /// Gets or sets the connection details.
        /// </summary>
        /// <value>The connection details.</value>
        public string ConnectionDetails { get; set; }

        /// <summary>
        /// Gets the execution status.
        /// </summary>
        /// <value>The execution status.</value>
        public SqlExecutionStatus ExecutionStatus
        {
            get
            {
                // Status and failure are read under the same lock the execute and cancel threads
                // use to write them.
                lock (_syncObject)
                {
                    return _executionStatus;
                }
            }
        }

        /// <summary>
        /// Gets or sets the execution timeout.
        /// </summary>
        /// <value>The execution timeout.</value>
        public int ExecutionTimeout
        {
            get
            {
                return _executionTimeout;
            }

            set
            {
                _executionTimeout = value;
            }
        }

        /// <summary>
        /// Holds the execution timeout
        /// </summary>
        private int _executionTimeout = 30;
        
        /// <summary>
        /// Gets the failure on last execution.
        /// </summary>
        /// <value>The failure on last execution.</value>
        public Exception LastExecutionFailure
        {
            get
            {
                lock (_syncObject)
                {
                    return _lastExecutionFailure;
                }
            }
        }

        /// <summary>
        /// Gets the result of last execution
        /// </summary>
        /// <value>The last result.</value>
        public SqlExecutionResult LastResult { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether execution stops after the first batch error.
        /// </summary>
        /// <value><c>true</c> if [stop after first batch error]; otherwise, <c>false</c>.</value>
        public bool StopAfterFirstBatchError
        {
            get
            {
                return _stopAfterFirstBatchError;
            }

            set
            {
                _stopAfterFirstBatchError = value;
            }
        }

        /// <summary>
        /// Cancels the execution asynchronously.
        /// </summary>
        public void CancelExecution()
        {
            // The status is read once under the lock, and both checks use that single snapshot.
            SqlExecutionStatus status = ExecutionStatus;

            if (status != SqlExecutionStatus.Idle && 
                status != SqlExecutionStatus.Canceling)
            {
                // Cancellation runs on its own thread so the caller is not blocked while the batch
                // notices the flag. A second request is ignored while the engine is already Idle
                // or Canceling.
                new Thread(CancelThread) { Name = "Cancel Thread" }.Start();
            }
        }

        /// <summary>
        /// Starts the execution method on a separate thread.
        /// </summary>
        /// <param name="sqlFileName">Name of the SQL file to execute.</param>
        public void StartExecute(string sqlFileName)
        {
            // The file name is captured now, but ConnectionDetails and the separator are read when
            // the new thread runs.
            this._threadExecute = new Thread(delegate()
            {
                ExecuteThread(
                    new SqlFileExecutor(
                        sqlFileName, 
                        ConnectionDetails, 
                        _batchSeparator));
            }) { Name = "Execution Thread" };

            this._threadExecute.Start();
        }

        /// <summary>
        /// Polls the execution status until it is back to running/awaiting 
        /// new statements (Idle). Only waits 5 seconds for this to happen.
        /// </summary>
        private void CancelThread()
        {
            // ExecuteBatch reads this flag on every pass of its wait loop. Setting it is the only
            // way an in-flight batch learns it should stop.
            lock (_syncObject)
            {
                _cancelling = true;
            }

            Stopwatch watch = new Stopwatch();
            watch.Start();

            while (true)
            {
                // Idle here means the execute thread stopped the batch on its own and set the
                // status itself. In that case it has already returned without raising
                // ExecutionComplete or ExecutionFailed.
                if (ExecutionStatus == SqlExecutionStatus.Idle)
                {
                    EventHandlerExtensions.Raise(ExecutionAborted, this);
                    break;
                }
                else
                {
                    // The grace period is 5000 ms, polled every 50 ms, so about 100 checks before
                    // the thread is aborted by force.
                    if (watch.ElapsedMilliseconds > 5000)
                    {
                        this._threadExecute.SafeAbort();
                        // The aborted thread may never reach its own status update, so Idle is
                        // forced here. SetExecutionStatus also clears _threadExecute when it moves
                        // to Idle.
                        SetExecutionStatus(SqlExecutionStatus.Idle);
                        EventHandlerExtensions.Raise(ExecutionAborted, this);
                        break;
                    }

                    Thread.Sleep(50);
                }
            }
        }

        /// <summary>
        /// Fires when rows are returned
        /// </summary>
        /// <param name="sender">Ignored</param>
        /// <param name="e">Event information</param>
        private void DgrRowsReturned(
            object sender,
            Events.RowsReturnedEvent e)
        {
            EventHandlerExtensions.Raise(RowsReturned, this, e);
        }

        /// <summary>
        /// Executes a single batch.
        /// </summary>
        /// <param name="executionContext">Execution context facade object.</param>
        /// <param name="gridsCollection">Grids collection that will hold the result(s) of current batch execution.</param>
        /// <param name="executionErrors">Execution errors collection</param>
        /// <param name="currentBatchIndex">Current batch index</param>
        /// <param name="connection">The connection to use.</param>
        /// <param name="currentBatch">The current batch to execute.</param>
        /// <param name="batchCount">The number of batches to process</param>
        /// <returns>true if execution aborted.</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
        [SuppressMessage(
            "Microsoft.Design", 
            "CA1031:DoNotCatchGeneralExceptionTypes", 
            Justification = "Exception is marshalled.")]
        private bool ExecuteBatch(
            SqlFileExecutor executionContext,
            DataGridsCollection gridsCollection,
            ICollection<SqlExecutionError> executionErrors,
            int currentBatchIndex,
            SqlConnection connection,
            ParsedBatch currentBatch,
            int batchCount)
        {
            bool aborting = false;

            // CommandTimeout 0 means the client never times out a script batch, so a long batch
            // stops only through CancelExecution. ExecutionTimeout applies only to the setup
            // commands built by GetCommand.
            using (SqlCommand commandToExecute = new SqlCommand(currentBatch.BatchSql, connection)
                                                 {
                                                     CommandType = CommandType.Text,
                                                     CommandTimeout = 0
                                                 })
            {
                // Register with statement completed event to track what command is being executed.
                commandToExecute.StatementCompleted += executionContext.StatementCompletedHandler;

                try
                {
                    // Raise event indicating that execution of batch is about to start
                    EventHandlerExtensions.Raise(BatchStarting, this, new BatchStartingEvent(currentBatchIndex + 1, batchCount));

                    // Set execution status to 'Executing'
                    SetExecutionStatus(SqlExecutionStatus.Executing);

                    // Enter a loop that periodically checks whether we're
                    // being asked to cancel, or whether the async execute
                    // has completed normally.
                    IAsyncResult asyncResult = commandToExecute.BeginExecuteReader();

                    // The reader is started asynchronously so this loop can check the cancel flag
                    // every millisecond while the server works.
                    while (!asyncResult.IsCompleted)
                    {
                        bool cancelling;

                        lock (_syncObject)
                        {
                            cancelling = _cancelling;
                        }

                        if (cancelling)
                        {
                            // Canceling is raised before the Cancel call so listeners can see the
                            // stop in progress. Idle follows once the command has been told to
                            // cancel.
                            SetExecutionStatus(SqlExecutionStatus.Canceling);

                            commandToExecute.Cancel();

                            // Setting the status like this removes the need for
                            // the BeginExecuteReader IAsyncResult.WaitCallback
                            // to call commandToExecute.EndExecuteReader.
                            SetExecutionStatus(SqlExecutionStatus.Idle);

                            aborting = true;

                            // Returning true makes ExecuteThread return at once. No LastResult is
                            // stored and neither ExecutionComplete nor ExecutionFailed is raised,
                            // because CancelThread raises ExecutionAborted instead.
                            return aborting;
                        }

                        Thread.Sleep(1);
                    }

                    using (SqlDataReader reader = commandToExecute.EndExecuteReader(asyncResult))
                    {
                        bool eof = false;
                        
                        // A batch can return several result sets. Each one with columns becomes
                        // its own grid, in the order the server sends them.
                        while (!eof)
                        {
                            // If there are any fields in the result
                            if (reader.FieldCount > 0)
                            {
                                SetExecutionStatus(SqlExecutionStatus.ReadingResults);

                                DataGridRows dgr = new DataGridRows();
                                // The row event handler is attached only while this result set is
                                // being read, and is removed before the grid is stored.
                                dgr.RowsReturned += DgrRowsReturned;
                                dgr.FromDataReader(reader, 10000, 0, false, false);
                                dgr.RowsReturned -= DgrRowsReturned;

                                // Add it to the grids collection
                                gridsCollection.AddGrid(dgr);
                            }

                            // try to see if there is another result set
                            if (!reader.NextResult())
                            {
                                eof = true; // no more results
                            }
                        }
                    }
                }
                catch (ThreadAbortException)
                {
                    aborting = true;
                    return aborting;
                }
                catch (SqlException sqlEx)
                {
                    // Have to grab potentially multiple errors from SqlException.
                    foreach (SqlError error in sqlEx.Errors)
                    {
                        executionErrors.Add(new SqlExecutionError(error, currentBatch));
                    }
                }
                catch (Exception ex)
                {
                    // Generic error wrapping.
                    executionErrors.Add(new SqlExecutionError(ex.Message, currentBatch.StartLineNumber));
                }
            }

            return aborting;
        }

        /// <summary>
        /// Executes the sql file specified inside the execution context object.
        /// </summary>
        /// <param name="executionContext">Execution context object.</param>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
        [SuppressMessage(
            "Microsoft.Design", 
            "CA1031:DoNotCatchGeneralExceptionTypes", 
            Justification = "Exception is marshalled.")]
        [SuppressMessage(
            "Microsoft.Usage", 
            "CA2202:Do not dispose objects multiple times", 
            Justification = "False positive.")]
        [SuppressMessage(
            "Microsoft.Reliability", 
            "CA2001:AvoidCallingProblematicMethods", 
            MessageId="System.GC.Collect", 
            Justification = "Collecting after OutOfMemoryException.")]
        private void ExecuteThread(SqlFileExecutor executionContext)
        {
            // The connection details must parse as a connection string. This happens inside the
            // try block, so a parse failure is reported through ExecutionFailed.
            SqlConnectionStringBuilder connectionStringBuilder = new SqlConnectionStringBuilder();

            DataGridsCollection dgc;

            lock (_syncObject)
            {
                // The flag is cleared at the start of each run, so a cancel left over from an
                // earlier run cannot stop this one.
                _cancelling = false;
            }

            try
            {
                connectionStringBuilder.ConnectionString = executionContext.ConnectionDetails;

                dgc = new DataGridsCollection(connectionStringBuilder.DataSource, connectionStringBuilder.InitialCatalog);

                List<SqlExecutionError> executionErrors = new List<SqlExecutionError>();

                // With System.Data.SqlClient on .NET 4.0, BeginExecuteReader needs Asynchronous
                // Processing enabled in the connection string.
                connectionStringBuilder.AsynchronousProcessing = true;

                using (SqlConnection conn = new SqlConnection(connectionStringBuilder.ConnectionString))
                {
                    // Session settings are applied before InfoMessage is hooked, so any messages
                    // from the setup commands are not captured in the output.
                    conn.Open();

                    // Set things up in connection.
                    PerformSets(conn);

                    // Hook messages.
                    conn.InfoMessage += executionContext.InfoMessageHandler;

                    // First, scan the file to tell other threads, "how many?"
                    int batchCount = 0;

                    // The first pass only counts batches, so BatchStarting can report a total. The
                    // file is parsed twice, so it must not change between the two passes. An empty
                    // file gives a count of 0, runs no batch and completes with no grids.
                    using (FileStream inputStream = new FileStream(executionContext.SqlFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                        using (StreamBatchParser parser = new StreamBatchParser(inputStream, executionContext.BatchSeparator))
                        {
                            while (parser.Next() != null)
                            {
                                batchCount++;
                            }
                        }
                    }

                    // Now, rewind the file and begin passing batches to the server
                    int currentBatchIndex = 0;

                    using (FileStream inputStream = new FileStream(executionContext.SqlFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                        using (StreamBatchParser parser = new StreamBatchParser(inputStream, executionContext.BatchSeparator))
                        {
                            ParsedBatch currentBatch;

                            while ((currentBatch = parser.Next()) != null)
                            {
                                // currentBatchIndex is zero-based and ExecuteBatch reports it plus
                                // one. For example, the third of five batches is reported as (3,
                                // 5).
                                if (ExecuteBatch(executionContext, dgc, executionErrors, currentBatchIndex, conn, currentBatch, batchCount))
                                {
                                    // This early return skips detaching InfoMessage and building a
                                    // result, but the using blocks still close the file and the
                                    // connection.
                                    return; // Cancelling, early bail-out.
                                }

                                // Errors are checked after every batch, so the first time the
                                // count is above zero, the batch just run is the one that failed.
                                // The stop notice carries that batch's start line.
                                if (_stopAfterFirstBatchError && executionErrors.Count > 0)
                                {
                                    // Add the Execution Stopped error & exit the loop
                                    executionErrors.Add(new SqlExecutionError(
                                        GridResources.SqlStreamExecutionEngine_ExecutionStopped,
                                        currentBatch.StartLineNumber));
                                    break;
                                }

                                // The counter is not advanced on break, so it still points at the
                                // batch that failed.
                                currentBatchIndex++;
                            }
                        }
                    }

                    // Detach from the connection
                    conn.InfoMessage -= executionContext.InfoMessageHandler;
                }

                // Record the messages and completion time
                dgc.Messages = executionContext.ExecutionOutput;
                // The completion time is local time, not UTC.
                dgc.CompletionTime = DateTime.Now;
                // InError and the choice between ExecutionFailed and ExecutionComplete both depend
                // only on batch errors. Server messages that are not errors do not count.
                dgc.InError = executionErrors.Count > 0;

                dgc.AddErrors(executionErrors);

                SqlExecutionResult er = new SqlExecutionResult(executionContext.ConnectionDetails, null, dgc, connectionStringBuilder.InitialCatalog);

                lock (_syncObject)
                {
                    LastResult = er;
                }

                // The status is set to Idle before the outcome event is raised, so handlers
                // already see Idle and _threadExecute already cleared, and can start a new run.
                SetExecutionStatus(SqlExecutionStatus.Idle);

                if (executionErrors.Count > 0)
                {
                    EventHandlerExtensions.Raise(ExecutionFailed, this);
                }
                else
                {
                    EventHandlerExtensions.Raise(ExecutionComplete, this);
                }
            }
            catch (ThreadAbortException)
            {
                // A forced abort leaves LastResult and LastExecutionFailure unchanged and raises
                // no failure event. CancelThread raises ExecutionAborted.
                SetExecutionStatus(SqlExecutionStatus.Idle);
            }
            catch (OutOfMemoryException ex)
            {
                SetExecutionStatus(SqlExecutionStatus.Idle);

                // Must run garbage collector after out of memory to flush the 
                // large object heap so the next execution can succeed.
                GC.Collect();

                lock (_syncObject)
                {
                    _lastExecutionFailure = ex;
                }

                EventHandlerExtensions.Raise(ExecutionFailed, this);
            }
            catch (Exception ex)
            {
                // Any other failure replaces the partly filled grid collection, so grids already
                // read are dropped. A single general error with line 0 is stored instead.
                SetExecutionStatus(SqlExecutionStatus.Idle);

                lock (_syncObject)
                {
                    // Create empty results... Build generic error into results object.
                    dgc = new DataGridsCollection(connectionStringBuilder.DataSource, connectionStringBuilder.InitialCatalog);

                    // Line 0 marks an error that does not belong to any script line.
                    dgc.ErrorList.Add(new SqlExecutionError(
                        string.Format(CultureInfo.CurrentCulture, GridResources.SqlStreamExecutionEngine_GeneralError, ex.Message),
                        0));

                    // Log the error
                    LastResult = new SqlExecutionResult(executionContext.ConnectionDetails, new SqlExecutionTimeSpan(), dgc, connectionStringBuilder.InitialCatalog);
                    _lastExecutionFailure = ex;
                }

                EventHandlerExtensions.Raise(ExecutionFailed, this);
            }
        }

        /// <summary>
        /// Gets the SqlCommand that will have its timeout set.
        /// </summary>
        /// <param name="SQL">The SQL to execute.</param>
        /// <param name="connection">The connection.</param>
        /// <returns>An initialized SqlCommand</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
        private SqlCommand GetCommand(string SQL, SqlConnection connection)
        {
            SqlCommand loCommand = null;

            try
            {
                // Setup commands use ExecutionTimeout in seconds, 30 by default. Script batches
                // use no timeout at all.
                loCommand = new SqlCommand(SQL, connection)
                                {
                                    CommandType = CommandType.Text,
                                    CommandTimeout = ExecutionTimeout
                                };

                return loCommand;
            }
            catch (Exception)
            {
                // loCommand is still null if the constructor itself threw, so there is nothing to
                // dispose in that case.
                if (loCommand != null)
                {
                    loCommand.Dispose();
                }

                throw;
            }

        }

        /// <summary>
        /// Perform the required sets on the new SQL connection.
        /// </summary>
        /// <param name="connection">The connection.</param>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId="GarbeNix.Common.Sql.Execution.SqlStreamExecutionEngine.GetCommand(System.String,System.Data.SqlClient.SqlConnection)", Justification="These commands are not localized")]
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex.")]
        private void PerformSets(SqlConnection connection)
        {
            // See if we want to set the environment.
            ServerEnvironmentSettings settings = new ServerEnvironmentSettings();
            
            // Each SET is sent as its own command and round trip. Every setting applies to this
            // connection's session and so lasts for all batches of the run.
            if (settings.SetEnvironmentSettingsOnConnect)
            {
                // And do it.
                using (SqlCommand cmdRowCount = GetCommand("SET ROWCOUNT " + settings.RowCount.ToString(CultureInfo.InvariantCulture), connection))
                {
                    cmdRowCount.ExecuteNonQuery();
                }

                using (SqlCommand cmdTextSize = GetCommand("SET TEXTSIZE " + settings.TextSize.ToString(CultureInfo.InvariantCulture), connection))
                {
                    cmdTextSize.ExecuteNonQuery();
                }

                using (SqlCommand cmdNoCount = GetCommand("SET NOCOUNT " + (settings.NoCount ? "ON" : "OFF"), connection))
                {
                    cmdNoCount.ExecuteNonQuery();
                }

                using (SqlCommand cmdNoExec = GetCommand("SET NOEXEC " + (settings.NoExec ? "ON" : "OFF"), connection))
                {
                    cmdNoExec.ExecuteNonQuery();
                }

                using (SqlCommand cmdParseOnly = GetCommand("SET PARSEONLY " + (settings.ParseOnly ? "ON" : "OFF"), connection))
                {
                    cmdParseOnly.ExecuteNonQuery();
                }

                using (SqlCommand cmdConcatNull = GetCommand("SET CONCAT_NULL_YIELDS_NULL " + (settings.ConcatNullYieldsNull ? "ON" : "OFF"), connection))
                {
                    cmdConcatNull.ExecuteNonQuery();
                }

                using (SqlCommand cmdArithAbort = GetCommand("SET ARITHABORT " + (settings.ArithAbort ? "ON" : "OFF"), connection))
                {
                    cmdArithAbort.ExecuteNonQuery();
                }

                using (SqlCommand cmdShowPlanText = GetCommand("SET SHOWPLAN_TEXT " + (settings.ShowPlanText ? "ON" : "OFF"), connection))
                {
                    cmdShowPlanText.ExecuteNonQuery();
                }

                using (SqlCommand cmdStatisticsTime = GetCommand("SET STATISTICS TIME " + (settings.StatisticsTime ? "ON" : "OFF"), connection))
                {
                    cmdStatisticsTime.ExecuteNonQuery();
                }

                using (SqlCommand cmdStatisticsIo = GetCommand("SET STATISTICS IO " + (settings.StatisticsIo ? "ON" : "OFF"), connection))
                {
                    cmdStatisticsIo.ExecuteNonQuery();
                }

                // The isolation level and deadlock priority come from enum values turned into SQL
                // keywords by EnumExtensions.GetSql.
                using (SqlCommand cmdIsolationLevel = GetCommand("SET TRANSACTION ISOLATION LEVEL " + Helper.EnumExtensions.GetSql(settings.TransactionIsolationLevel), connection))
                {
                    cmdIsolationLevel.ExecuteNonQuery();
                }

                using (SqlCommand cmdDeadlockPriority = GetCommand("SET DEADLOCK_PRIORITY " + Helper.EnumExtensions.GetSql(settings.DeadlockPriority), connection))
                {
                    cmdDeadlockPriority.ExecuteNonQuery();
                }

                using (SqlCommand cmdLockTimeout = GetCommand("SET LOCK_TIMEOUT " + settings.LockTimeout.ToString(CultureInfo.InvariantCulture), connection))
                {
                    cmdLockTimeout.ExecuteNonQuery();
                }

                using (SqlCommand cmdQGCL = GetCommand("SET QUERY_GOVERNOR_COST_LIMIT " + settings.QueryGovernorCostLimit.ToString(CultureInfo.InvariantCulture), connection))
                {
                    cmdQGCL.ExecuteNonQuery();
                }

                // SET ANSI_DEFAULTS ON turns on QUOTED_IDENTIFIER, IMPLICIT_TRANSACTIONS,
                // CURSOR_CLOSE_ON_COMMIT, ANSI_PADDING, ANSI_WARNINGS, ANSI_NULLS and
                // ANSI_NULL_DFLT_ON together. That is why each of these is set one by one only
                // when it is off.
                if (settings.AnsiDefaults)
                {
                    using (SqlCommand cmdAnsiDefaults = GetCommand("SET ANSI_DEFAULTS ON", connection))
                    {
                        cmdAnsiDefaults.ExecuteNonQuery();
                    }
                }
                else
                {
                    using (SqlCommand cmdQuotedIdentifier = GetCommand("SET QUOTED_IDENTIFIER " + (settings.QuotedIdentifier ? "ON" : "OFF"), connection))
                    {
                        cmdQuotedIdentifier.ExecuteNonQuery();
                    }

                    using (SqlCommand cmdImplicitTransactions = GetCommand("SET IMPLICIT_TRANSACTIONS " + (settings.ImplicitTransactions ? "ON" : "OFF"), connection))
                    {
                        cmdImplicitTransactions.ExecuteNonQuery();
                    }

                    using (SqlCommand cmdCLCI = GetCommand("SET CURSOR_CLOSE_ON_COMMIT " + (settings.CursorCloseOnCommit ? "ON" : "OFF"), connection))
                    {
                        cmdCLCI.ExecuteNonQuery();
                    }

                    using (SqlCommand cmdAnsiPadding = GetCommand("SET ANSI_PADDING " + (settings.AnsiPadding ? "ON" : "OFF"), connection))
                    {
                        cmdAnsiPadding.ExecuteNonQuery();
                    }

                    using (SqlCommand cmdAnsiWarnings = GetCommand("SET ANSI_WARNINGS " + (settings.AnsiWarnings ? "ON" : "OFF"), connection))
                    {
                        cmdAnsiWarnings.ExecuteNonQuery();
                    }

                    using (SqlCommand cmdAnsiNulls = GetCommand("SET ANSI_NULLS " + (settings.AnsiNulls ? "ON" : "OFF"), connection))
                    {
                        cmdAnsiNulls.ExecuteNonQuery();
                    }

                    using (SqlCommand cmdAnsiNullDfltOn = GetCommand("SET ANSI_NULL_DFLT_ON " + (settings.AnsiNullDefaultOn ? "ON" : "OFF"), connection))
                    {
                        cmdAnsiNullDfltOn.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Sets the execution status.
        /// </summary>
        /// <param name="newStatus">New execution status.</param>
        private void SetExecutionStatus(SqlExecutionStatus newStatus)
        {
            bool statusChanged = false;

            lock (_syncObject)
            {
                // The event fires only on a real change, so setting the same status twice raises
                // nothing.
                if (_executionStatus != newStatus)
                {
                    _executionStatus = newStatus;
                    statusChanged = true;

                    if (_executionStatus == SqlExecutionStatus.Idle)
                    {
                        // Moving to Idle drops the thread reference. After that, CancelThread's
                        // forced abort has no thread to target, and a new StartExecute sets a
                        // fresh one.
                        this._threadExecute = null;
                    }
                }
            }

            if (statusChanged)
            {
                // The event is raised outside the lock, so handlers that read ExecutionStatus or
                // LastExecutionFailure do not run while the lock is held.
                EventHandlerExtensions.Raise(ExecutionStatusChanged, this);
            }
        }
    }
}
