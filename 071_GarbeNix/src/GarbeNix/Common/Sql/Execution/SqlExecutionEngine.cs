namespace GarbeNix.Common.Sql.Execution
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Data.SqlClient;
    using System.Diagnostics;
    using System.Globalization;
    using System.Linq;
    using System.Security.Permissions;
    using System.Threading;
    using Batching;
    using BatchRunner;
    using DataGrid;
    using Helper;
    using GarbeNix.Common.Helper;
    using CodeAnalysis = System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// An engine for executing a SQL statement against a database.
    /// </summary>
    [Localizable(false)]
    public class SqlExecutionEngine : IDisposable
    {
        /// <summary>
        /// Field for BatchSeparator  property.
        /// </summary>
        private string? _batchSeparator = "GO";

        /// <summary>
        /// Field for the busy flag.
        /// This flag is true when the class is in the middle of something which the user would
        /// possibly not want to interrupt a.k.a. "busy".
        /// </summary>
        private bool _busy;

        /// <summary>
        /// Cancelling flag. 
        /// </summary>
        private bool _cancelling;

        /// <summary>
        /// Field for Connecction.
        /// </summary>
        private SqlConnection? _connection;

        /// <summary>
        /// Field for ConnectionDetails property.
        /// </summary>
        private string? _connectionDetails;

        /// <summary>
        /// Thread used for the connection process.
        /// </summary>
        private Thread? _connectionThread;

        /// <summary>
        /// Connection currently used for an execution.
        /// </summary>
        private SqlConnection? _currentExecutionConnection;

        /// <summary>
        /// Holds the SPID of the current execution connection.
        /// </summary>
        private int _currentExecutionSpid;

        /// <summary>
        /// Field for ExecutionStatus property.
        /// </summary>
        private SqlExecutionStatus _executionStatus = SqlExecutionStatus.Idle;

        /// <summary>
        /// Holds exceptions from execution failure, if any occurred.
        /// </summary>
        private Exception? _failureException;

        /// <summary>
        /// Holds the server process ID.
        /// </summary>
        private int _serverProcessId;

        /// <summary>
        /// Holds the server user name.
        /// </summary>
        private string? _serverUserName;

        /// <summary>
        /// Thread to perform an execution.
        /// </summary>
        private Thread? _thread;
        /// <summary>
        /// With the default OnDemand, the main connection is closed after every execution.
        /// </summary>
        private ConnectionPreference _connectionHandlingPreference = ConnectionPreference.OnDemand;

        /// <summary>
        /// Synchronization object for SqlExecutionEngine.
        /// </summary>
        private readonly object _syncLock = new object();
        /// <summary>
        /// Empty whenever no execution connection is tracked.
        /// </summary>
        private string _connectionUser = string.Empty;

        /// <summary>
        /// Holds the ServerEnvironmentSettings object.
        /// </summary>
        private ServerEnvironmentSettings? _environmentSettings = new ServerEnvironmentSettings();

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlExecutionEngine"/> class.
        /// </summary>
        public SqlExecutionEngine()
        {
            // ExecutionTimeout is in seconds; 0 turns the per-batch wait limit off.
            ExecutionTimeout = 30;
            AuditProperties = new ExecutionAuditProperties();
            InterceptXmlResultSets = false;
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="SqlExecutionEngine"/> class.
        /// </summary>
        ~SqlExecutionEngine()
        {
            Dispose(false);
        }

        /// <summary>
        /// Raised when a batch is starting.
        /// </summary>
        public event EventHandler<BatchStartingEvent>? BatchStarting;

        /// <summary>
        /// Raised when busy status changes.
        /// </summary>
        public event EventHandler<EventArgs>? BusyChanged;

        /// <summary>
        /// Raised when the connection is opened.
        /// </summary>
        public event EventHandler<EventArgs>? Connected;

        /// <summary>
        /// Raised when a connection attempt fails.
        /// </summary>
        public event EventHandler<EventArgs>? ConnectFailed;

        /// <summary>
        /// Raised when connecting to the database.
        /// </summary>
        public event EventHandler<EventArgs>? Connecting;

        /// <summary>
        /// Raised when a connection is successful for a context-specific connection.
        /// </summary>
        public event EventHandler<Events.DatabaseConnectionDetailsEventArgs>? ContextSpecificConnected;

        /// <summary>
        /// Raised when a connection attempt fails for a context-specific connection.
        /// </summary>
        public event EventHandler<Events.DatabaseConnectionDetailsEventArgs>? ContextSpecificConnectFailed;

        /// <summary>
        /// Raised when connecting to the database for a context-specific connection.
        /// </summary>
        public event EventHandler<Events.DatabaseConnectionDetailsEventArgs>? ContextSpecificConnecting;

        /// <summary>
        /// Raised when a context-specific connection has been disconnected.
        /// This is used when the SqlExecutionEngine is intercepting USE statements and
        /// executing in parallel.
        /// </summary>
        public event EventHandler<EventArgs>? ContextSpecificDisconnected;

        /// <summary>
        /// Raised when the database context has changed to tell the referencer about it.
        /// </summary>
        public event EventHandler<DatabaseContextChangedEvent>? DatabaseContextChanged;

        /// <summary>
        /// Raised when connection to the database is closed.
        /// </summary>
        public event EventHandler<EventArgs>? Disconnected;

        /// <summary>
        /// Raised when an executing batch is forcibly aborted.
        /// </summary>
        public event EventHandler<EventArgs>? ExecutionAborted;

        /// <summary>
        /// Raised when an execution should be audited.
        /// </summary>
        public event EventHandler<ExecutionAuditQueueEvent>? ExecutionAuditEntry;

        /// <summary>
        /// Raised after the execution of all batches has completed.
        /// </summary>
        public event EventHandler<EventArgs>? ExecutionComplete;

        /// <summary>
        /// Raised when a failure occurs during a batch execution.
        /// </summary>
        public event EventHandler<EventArgs>? ExecutionFailed;

        /// <summary>
        /// Raised when execution status changes.
        /// </summary>
        public event EventHandler<EventArgs>? ExecutionStatusChanged;

        /// <summary>
        /// Raised when an execution times out.
        /// </summary>
        public event EventHandler<EventArgs>? ExecutionTimedOut;

        /// <summary>
        /// Raised when some rows are returned back.
        /// </summary>
        public event EventHandler<Events.RowsReturnedEvent>? RowsReturned;

        /// <summary>
        /// Raised when a syntax check is completed to tell the referencer that the execution complete.
        /// </summary>
        public event EventHandler<SyntaxCheckEventArgs>? SyntaxCheckComplete;

        /// <summary>
        /// Gets or sets a value indicating whether execution audit queue events will be raised.
        /// </summary>
        public bool AuditExecutions { get; set; }

        /// <summary>
        /// Gets or sets the audit properties which will be used for an execution.
        /// An execution audit entry requires that the AuditExecutions and AuditProperties properties
        /// be set; only when both are set will execution audit queue events be raised.
        /// </summary>
        public ExecutionAuditProperties AuditProperties { get; set; }

        /// <summary>
        /// Gets or sets the batch separator.
        /// </summary>
        public string BatchSeparator
        {
            get => _batchSeparator!;

            set
            {
                if (!string.IsNullOrEmpty(value))
                {
                    _batchSeparator = value;
                }
                else
                {
                    throw new ArgumentException(
                        "BatchSeparator cannot be null or empty.",
                        nameof(value));
                }
            }
        }

        /// <summary>
        /// Gets a flag from which the caller can determine whether or not the execution
        /// engine is busy processing.
        /// </summary>
        public bool Busy
        {
            get
            {
                lock (_syncLock)
                {
                    return _busy;
                }
            }

            private set
            {
                bool changed = false;
                lock (_syncLock)
                {
                    if (_busy != value)
                    {
                        _busy = value;
                        changed = true;
                    }
                }

                // The event is raised after the lock is released, so handlers never run while
                // _syncLock is held. It is raised only on an actual change.
                if (changed)
                {
                    BusyChanged.Raise(this);
                }
            }
        }

        /// <summary>
        /// Gets or sets the connection details.
        /// This is a standard SQL Server ADO.NET connection string;
        /// it is passed to the SqlConnection class.
        /// </summary>
        public string? ConnectionDetails
        {
            get
            {
                return _connectionDetails;
            }

            set
            {
                if (value == null)
                {
                    _connectionDetails = null;
                    // Setting null never closes the connection while an execution is running.
                    if (!Busy)
                    {
                        Close();
                    }
                }
                else if (value != _connectionDetails)
                {
                    // A different string closes the old connection first; setting the same string
                    // again does nothing.
                    if (IsConnected)
                    {
                        Close();
                    }

                    _connectionDetails = value;
                    // Under Preconnect, the new connection opens on a background thread, and the
                    // setter returns before it is open.
                    if (_connectionHandlingPreference == ConnectionPreference.Preconnect)
                    {
                        ConnectInternal();
                    }
                }
            }
        }

        /// <summary>
        /// Hold a value dictating when connections are made
        /// and closed down.
        /// </summary>
        public ConnectionPreference ConnectionHandlingPreference
        {
            get
            {
                return _connectionHandlingPreference;
            }

            set
            {
                bool busy = Busy;
                // Switching to Preconnect opens a connection at once if a connection string is
                // set. Switching to OnDemand closes the connection only when no execution is
                // running.
                if (value == ConnectionPreference.Preconnect &&
                    !IsConnected &&
                    _connectionDetails != null)
                {
                    ConnectInternal();
                }
                else if (value == ConnectionPreference.OnDemand &&
                    IsConnected &&
                    !busy)
                {
                    Close();
                }

                _connectionHandlingPreference = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to disable connection pooling on opened connections.
        /// </summary>
        public bool ConnectionPoolingDisabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether grid data need not be copied to the data grids collection object.
        /// </summary>
        public bool DiscardResults { get; set; }

        /// <summary>
        /// Gets or sets a ServerEnvironmentSettings object used when setting up a connection.
        /// </summary>
        public ServerEnvironmentSettings EnvironmentSettings
        {
            get
            {
                return _environmentSettings!;
            }

            set
            {
                // A null value is replaced with default settings, so the getter never returns
                // null.
                if (value == null)
                {
                    _environmentSettings = new ServerEnvironmentSettings();
                }
                else
                {
                    _environmentSettings = value;
                }
            }
        }

        /// <summary>
        /// Gets the status of execution.
        /// </summary>
        public SqlExecutionStatus ExecutionStatus
        {
            get
            {
                lock (_syncLock)
                {
                    return _executionStatus;
                }
            }
        }

        /// <summary>
        /// Gets or sets the execution timeout.
        /// </summary>
        public int ExecutionTimeout { get; set; }

        /// <summary>
        /// Gets or sets a value determining whether to include the actual execution plan
        /// of a query in with the returned result sets. The execution plans come out separate
        /// from the main result sets.
        /// </summary>
        public bool IncludeActualExecutionPlans { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether returned XML result sets are intercepted.
        /// </summary>
        public bool InterceptXmlResultSets { get; set; }

        /// <summary>
        /// Gets a value indicating whether this instance is connected to a database.
        /// </summary>
        public bool IsConnected
        {
            get
            {
                if (_connection == null)
                {
                    return false;
                }

                // Connecting, Open, Executing and Fetching all count as connected.
                return _connection.State != ConnectionState.Broken &&
                    _connection.State != ConnectionState.Closed;
            }
        }

        /// <summary>
        /// Gets exceptions caught from the thread execution.
        /// </summary>
        public Exception? LastExecutionFailure
        {
            get
            {
                lock (_syncLock)
                {
                    return _failureException;
                }
            }
        }

        /// <summary>
        /// Gets the result of the last execution.
        /// </summary>
        public SqlExecutionResult? LastResult { get; private set; }

        /// <summary>
        /// Gets or sets the maximum number of rows to return.
        /// </summary>
        public int RowLimit { get; set; }

        /// <summary>
        /// Gets the SPID as returned from the server.
        /// This SPID is the anonymous one created by "SELECT @@SPID".
        /// </summary>
        public int ServerProcessId
        {
            get
            {
                lock (_syncLock)
                {
                    // While an execution connection is tracked, its SPID is returned in place of
                    // the main connection's, including for an alternate connection.
                    return _currentExecutionConnection != null ? _currentExecutionSpid : _serverProcessId;
                }
            }
        }

        /// <summary>
        /// Gets the user associated with the server.
        /// </summary>
        public string ServerUserName
        {
            get
            {
                lock (_syncLock)
                {
                    // Like ServerProcessId, this reports the execution connection's user while one
                    // is tracked.
                    return _currentExecutionConnection is null ? _serverUserName! : _connectionUser;
                }
            }
        }
        /// <summary>
        /// Gets or sets a value indicating whether execution of batches should be stopped after the first batch
        /// with errors of any severity occurs.
        /// </summary>
        public bool StopAfterFirstBatchError { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether test mode is on.
        /// In test mode, the execution runs within a transaction that is rolled back.
        /// </summary>
        public bool TestMode { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the execution engine should use batch banners. These
        /// are a block of comments that is prepended to every batch to indicate the line number and
        /// the execution number of batches.
        /// </summary>
        public bool UseBatchBanners { get; set; }

        /// <summary>
        /// Cancels execution (if any is in progress).
        /// </summary>
        public void CancelExecution()
        {
            SqlExecutionStatus origExecutionStatus = ExecutionStatus;
            // Nothing starts while the status is Idle or already Canceling, so a repeated call
            // during a cancel starts no second cancel thread. The status only becomes Executing
            // when the first batch starts, so a call made while the script is parsed or the
            // connection opened finds Idle and starts nothing.
            if (origExecutionStatus != SqlExecutionStatus.Idle &&
                origExecutionStatus != SqlExecutionStatus.Canceling)
            {
                Thread thread = new Thread(CancelThread) { Name = "Cancel Thread" };
                thread.Start();
            }
        }

        /// <summary>
        /// Clears references to internal objects inside the object.
        /// </summary>
        public void ClearReferences()
        {
            // After this call AuditProperties is null until it is set again.
            Close();
            AuditProperties = null!;
            _connectionDetails = null;
            _failureException = null;
            if (LastResult != null)
            {
                LastResult.ClearReferences();
                LastResult = null!;
            }
        }

        /// <summary>
        /// Connects to the database.
        /// </summary>
        [CodeAnalysis.SuppressMessage(
            "Microsoft.Naming",
            "CA2204:Literals should be spelled correctly",
            MessageId = "connectionDetails",
            Justification = "Correct.")]
        public void Connect()
        {
            if (_connectionDetails == null)
            {
                throw new InvalidOperationException(
                    "connectionDetails must be set before connecting.");
            }

            ConnectInternal();
        }

        /// <summary>
        /// Closes the connection to the database.
        /// </summary>
        public void Disconnect()
        {
            Close();
        }

        /// <summary>
        /// Required by IDisposable.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);  // Needed because we have a destructor.
        }

        /// <summary>
        /// Starts the execution of the statement.
        /// </summary>
        /// <param name="sql">The largest SQL string.</param>
        /// <returns>Returns false if the class is already busy with an execution
        /// and the execution was not able to start; true otherwise.</returns>
        public bool StartExecute(string sql)
        {
            // Uses the main connection string with a line offset of 0. Only a missing connection
            // string throws; a closed connection is opened by the execution itself.
            if (_connectionDetails == null)
            {
                throw new NotConnectedException();
            }

            return StartExecute(sql, 0, _connectionDetails);
        }

        /// <summary>
        /// Starts execution with some custom objects.
        /// </summary>
        /// <param name="sql">The full SQL to execute.</param>
        /// <param name="lineNumberOffset">The offset of line numbers returned by the engine.</param>
        /// <param name="connectionDetails">The connection string over which the query will be executed.</param>
        /// <returns>True if execution starts, false if it's already started (busy).</returns>
        public bool StartExecute(string sql, int lineNumberOffset, string connectionDetails)
        {
            if (Busy)
            {
                return false;
            }

            Busy = true;

            // RowLimit, ExecutionTimeout, TestMode, banners and the separator are captured here,
            // so changing them later does not affect a running execution.
            // StopAfterFirstBatchError, IncludeActualExecutionPlans, InterceptXmlResultSets and
            // DiscardResults are read live by the execution thread.
            BatchOutputLog data = new BatchOutputLog(
                    sql,
                    lineNumberOffset,
                    _batchSeparator!,
                    connectionDetails,
                    RowLimit,
                    UseBatchBanners,
                    ExecutionTimeout,
                    connectionDetails != _connectionDetails,
                    TestMode);

            _thread = new Thread(() => ExecuteThread(data)) { Name = "Execution Thread" };

            _thread.Start();

            return true;
        }

        /// <summary>
        /// Checks the syntax of the sql to be executed. The results can be found in SyntaxCheckComplete.
        /// </summary>
        /// <param name="sql">The full SQL to check.</param>
        public void StartSyntaxCheck(string sql)
        {
            if (_connectionDetails == null)
            {
                throw new NotConnectedException();
            }

            // The status is set before Busy, so handlers of BusyChanged already see
            // CheckingSyntax.
            SetExecutionStatus(SqlExecutionStatus.CheckingSyntax);
            Busy = true;

            var batchArgument = sql;

            Thread thread = new Thread(() => SqlSyntaxCheckThread(batchArgument)) { Name = "Syntax Check Thread" };
            thread.Start();
        }

        /// <summary>
        /// Checks the syntax of the sql to be executed. The results can be found in SyntaxCheckComplete.
        /// </summary>
        /// <param name="batches">The batches to check.</param>
        public void StartSyntaxCheck(IEnumerable<ParsedBatch> batches)
        {
            if (_connectionDetails == null)
            {
                throw new NotConnectedException();
            }

            SetExecutionStatus(SqlExecutionStatus.CheckingSyntax);
            Busy = true;

            // The sequence is enumerated on the syntax thread, so it must stay valid until
            // SyntaxCheckComplete is raised.
            IEnumerable<ParsedBatch> batchArgument = batches;

            Thread thread = new Thread(() => SyntaxCheckThread(batchArgument)) { Name = "Syntax Check Thread" };
            thread.Start();
        }

        /// <summary>
        /// Provides the actual disposal.
        /// </summary>
        /// <param name="disposing">A value indicating whether the objects is being disposed via the
        /// Dispose method.</param>
        protected virtual void Dispose(bool disposing)
        {
            Close();
        }

        /// <summary>
        /// Raises the ExecutionAborted event after an execution has been aborted.
        /// </summary>
        protected virtual void OnExecutionAborted()
        {
            // Handlers of ExecutionAborted already see Busy false and the execution connection
            // released.
            Busy = false;
            DisconnectInternal();

            try
            {
                // Only reached when DisconnectInternal left the main connection in place; any
                // failure here is ignored.
                if (_connection != null)
                {
                    using (SqlCommand sqlCommand =
                        new SqlCommand("SELECT @@SPID", _connection))
                    {
                        using (SqlDataReader sqlDataReader = sqlCommand.ExecuteReader())
                        {
                            if (sqlDataReader.HasRows)
                            {
                                sqlDataReader.Read();
                            }
                        }
                    }
                }
            }
            catch (InvalidOperationException)
            {
                // Slightly kludgy, but we're losing the connection.. so just ignore exceptions
                // about the data reader being closed.
            }
            catch (SqlException)
            {
                // Slightly kludgy, but we're losing the connection.. so just ignore exceptions
                // about the data reader being closed.
            }

            ExecutionAborted.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// Runs on its own thread so that CancelExecution returns at once. The flag it sets is read
        /// by WaitForExecution on the execution thread. ExecuteThread clears it again when the next
        /// execution starts.
        /// </summary>
        private void CancelThread()
        {
            lock (_syncLock)
            {
                _cancelling = true;
            }

            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();
            // Polls every 50 ms. If the execution thread has already reached Idle, the abort is
            // only announced. Otherwise the thread is aborted after 5000 ms. In test mode the
            // thread is never aborted, and the loop keeps waiting until the status becomes Idle.
            while (true)
            {
                if (ExecutionStatus == SqlExecutionStatus.Idle)
                {
                    OnExecutionAborted();
                    break;
                }
                else if (stopwatch.ElapsedMilliseconds > 5000 && !TestMode)    // Wait N seconds
                {
                    // The abort must come before the status is set to Idle, because
                    // SetExecutionStatus(Idle) sets _thread to null.
                    _thread.SafeAbort();
                    SetExecutionStatus(SqlExecutionStatus.Idle);
                    OnExecutionAborted();
                    break;
                }

                Thread.Sleep(50);
            }
        }

        /// <summary>
        /// Closes the connection.
        /// </summary>
        private void Close()
        {
            if (_connection != null)
            {
                if (_connection.State != ConnectionState.Broken ||
                    _connection.State != ConnectionState.Closed)
                {
                    try
                    {
                        // A running execution is cancelled before the connection is closed. The
                        // cancel runs on its own thread, so this does not wait for it.
                        if (_executionStatus != SqlExecutionStatus.Idle)
                        {
                            CancelExecution();
                        }

                        _serverProcessId = 0;
                        _serverUserName = string.Empty;
                        _connection.Close();
                    }
                    catch (InvalidOperationException)
                    {
                        // Some ADO.NET operations will close the connection; calling close on a closed
                        // connection will cause an InvalidOperationException, which is safe to ignore.
                    }
                    catch (SqlException)
                    {
                        // Some ADO.NET operations will close the connection; calling close on a closed
                        // connection will cause an InvalidOperationException, which is safe to ignore.
                    }

                    Disconnected.Raise(this);
                }

                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }
        }

        /// <summary>
        /// Internal method that actually creates the SqlConnection object and tries to open it.
        /// </summary>
        /// <param name="connectionDetails">The connection string.</param>
        /// <param name="connectionProcessId">The spid of the connection is returned in this parameter.</param>
        /// <param name="connectionUserName">The user name associated with the connection.</param>
        /// <param name="isAlternate">When true, the connection will not replace the main, pre-created connection.</param>
        /// <param name="trackAsExecutionConnection">When true, the connection is registered as the current execution connection.</param>
        /// <returns>A new SqlConnection object; can be null if it can't be opened.</returns>
        [CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General handling needed here.")]
        private SqlConnection? CreateAndOpenConnection(
            string connectionDetails,
            out int connectionProcessId,
            out string connectionUserName,
            bool isAlternate,
            bool trackAsExecutionConnection)
        {
            SqlConnectionStringBuilder connStrBuilder = new SqlConnectionStringBuilder(connectionDetails);
            if (isAlternate)
            {
                ContextSpecificConnecting.Raise(this, new Events.DatabaseConnectionDetailsEventArgs(connectionDetails));
            }
            else
            {
                Connecting.Raise(this);
            }

            connectionProcessId = 0;
            connectionUserName = string.Empty;
            // The connection string is rewritten for asynchronous processing and pooling before
            // use. connStrBuilder keeps the unmodified string for the error result.
            SqlConnection connection = new SqlConnection(ModifyConnectionString(connectionDetails));

            try
            {
                connection.Open();

                bool isAzure = false;

                using (SqlCommand sqlCommand = CreateSqlCommand("SELECT @@SPID, CURRENT_USER, @@VERSION", connection))
                {
                    using (SqlDataReader sqlDataReader = sqlCommand.ExecuteReader())
                    {
                        if (sqlDataReader.HasRows)
                        {
                            sqlDataReader.Read();
                            // @@SPID is a smallint, hence GetInt16.
                            connectionProcessId = sqlDataReader.GetInt16(0);
                            connectionUserName = sqlDataReader.GetString(1);
                            // A server counts as Azure when "azure" appears anywhere in @@VERSION,
                            // in any letter case. For such a server the SUSER_SNAME query below is
                            // skipped and the CURRENT_USER value is kept.
                            isAzure = sqlDataReader.GetString(2).IndexOf("azure", StringComparison.OrdinalIgnoreCase) >= 0;
                        }
                    }
                }

                // Recorded before the SUSER_SNAME query, so _connectionUser keeps the CURRENT_USER
                // value. The out parameter may still be replaced by the login name below.
                if (trackAsExecutionConnection)
                {
                    // We need to know of all connections.
                    lock (_syncLock)
                    {
                        _currentExecutionConnection = connection;
                        _currentExecutionSpid = connectionProcessId;
                        _connectionUser = connectionUserName;
                    }
                }

                if (!isAzure)
                {
                    using (SqlCommand cmd = CreateSqlCommand(
#pragma warning disable SA1128
                        "SELECT SUSER_SNAME()",
#pragma warning restore SA1128
                        connection))
                    {
                        using (SqlDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            if (sqlDataReader.HasRows)
                            {
                                sqlDataReader.Read();
                                connectionUserName = sqlDataReader.GetString(0);
                            }
                        }
                    }
                }

                // Perform various SET operations to be consistent with SSMS settings.
                PerformSets(_environmentSettings!, connection);

                if (isAlternate)
                {
                    ContextSpecificConnected.Raise(this, new Events.DatabaseConnectionDetailsEventArgs(connectionDetails));
                }
                else
                {
                    // Only a main connection is stored in _connection. An alternate connection is
                    // handed back to the caller and nowhere else.
                    _connection = connection;
                    Connected.Raise(this);
                    _connectionThread = null;
                }

                return connection;
            }
            catch (Exception ex)
            {
                connection.Dispose();
                _failureException = ex;

                DataGridsCollection gridsCollection = new DataGridsCollection(
                    connStrBuilder.DataSource,
                    connStrBuilder.InitialCatalog);

                gridsCollection.ErrorList.Add(
                    new SqlExecutionError(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            GridResources.SqlExecutionEngine_GeneralError,
                            ex.Message),
                        0));

                LastResult = new SqlExecutionResult(
                    connectionDetails,
                    new SqlExecutionTimeSpan(),
                    gridsCollection,
                    connStrBuilder.InitialCatalog);

                if (isAlternate)
                {
                    ContextSpecificConnectFailed.Raise(this, new Events.DatabaseConnectionDetailsEventArgs(connectionDetails));
                }
                else
                {
                    ConnectFailed.Raise(this);
                }

                return null;
            }
        }

        /// <summary>
        /// Tries to create a connection. If a connection already exists, it will use that. Otherwise,
        /// a new connection will be made.
        /// </summary>
        /// <param name="connectionDetails">The connection of the connection.</param>
        /// <param name="connectionProcessId">Returns the SPID of the connection.</param>
        /// <param name="connectionUserName">Gets the username of the connection.</param>
        /// <returns>A connection object; NULL if the connection could not be made.</returns>
        private SqlConnection? TryCreateOrUseLocalConnection(
            string connectionDetails,
            out int connectionProcessId,
            out string connectionUserName)
        {
            SqlConnectionStringBuilder otherBuilder = new SqlConnectionStringBuilder(connectionDetails);
            SqlConnectionStringBuilder thisBuilder = new SqlConnectionStringBuilder(_connectionDetails);
            // When server and database match, the main connection is reused and opened if needed,
            // and its SPID and user come from the cached fields. Otherwise a new alternate
            // connection is opened, and it never replaces _connection.
            if (thisBuilder.ServerAndDatabaseIsEqualTo(otherBuilder))
            {
                // They're on the same database, so just return the connection if it exists.
                if (!IsConnected)
                {
                    // CreateAndOpenConnection already stores a successful connection in
                    // _connection. On failure, this assignment sets _connection to null.
                    _connection = CreateAndOpenConnection(
                        connectionDetails,
                        out _serverProcessId,
                        out _serverUserName!,
                        false,
                        true);
                    connectionProcessId = _serverProcessId;
                    connectionUserName = _serverUserName!;
                    return _connection;
                }
                else
                {
                    connectionProcessId = _serverProcessId;
                    connectionUserName = _serverUserName!;
                    return _connection;
                }
            }
            else
            {
                // Otherwise it's a different server/database, so make a new connection.
                SqlConnection? connection = CreateAndOpenConnection(
                    connectionDetails,
                    out connectionProcessId,
                    out connectionUserName,
                    true,
                    true);
                return connection;
            }
        }

        /// <summary>
        /// Calls the connection thread to connect.
        /// </summary>
        private void ConnectInternal()
        {
            // Does nothing when already connected. Otherwise the connection opens in the
            // background, and the outcome is reported through Connected or ConnectFailed.
            if (!IsConnected)
            {
                _connectionThread = new Thread(ConnectThread) { Name = "Connection Thread" };
                _connectionThread.Start();
            }
        }

        /// <summary>
        /// Connection thread. Creates the connection to the database.
        /// </summary>
        private void ConnectThread()
        {
            // Not registered as an execution connection, so ServerProcessId reads the
            // _serverProcessId filled through the out parameter.
            _connection = CreateAndOpenConnection(
                _connectionDetails!,
                out _serverProcessId,
                out _serverUserName!,
                false,
                false);
        }

        /// <summary>
        /// Handles the RowsReturned event from the DataGridRows during an execution,
        /// and passes it on to any outside subscribers.
        /// </summary>
        /// <param name="sender">The sender of the event.</param>
        /// <param name="e">The RowsReturnedEvent object.</param>
        private void DgrRowsReturned(object? sender, Events.RowsReturnedEvent e)
        {
            RowsReturned.Raise(this, e);
        }

        /// <summary>
        /// Internal method for disconnecting.
        /// </summary>
        private void DisconnectInternal()
        {
            // Clearing these makes ServerProcessId and ServerUserName fall back to the main
            // connection's values.
            lock (_syncLock)
            {
                _currentExecutionConnection = null;
                _currentExecutionSpid = 0;
                _connectionUser = string.Empty;
            }

            // Under Preconnect the main connection stays open between executions. It is closed
            // only under OnDemand or once the connection string has been cleared.
            if (_connectionHandlingPreference == ConnectionPreference.OnDemand ||
                _connectionDetails is null)
            {
                Close();
            }
        }

        /// <summary>
        /// Executes a command against the database as well as the actual execution
        /// plan and returns the results.
        /// </summary>
        /// <param name="executionContext">Class holding the execution parameters.</param>
        /// <param name="gridsCollection">Data grids collection object.</param>
        /// <param name="executionTime">Execution time object.</param>
        /// <param name="cmd">The sql command to execute.</param>
        /// <param name="iar">The ADO asynchronous parameter.</param>
        private void ExecuteCommandAndGetResult(
            BatchOutputLog executionContext,
            DataGridsCollection gridsCollection,
            SqlExecutionTimeSpan executionTime,
            SqlCommand cmd,
            IAsyncResult iar)
        {
            // EndExecuteReader throws the server's errors for the batch as a SqlException, which
            // OriginalCode handles.
            using (SqlDataReader reader = cmd.EndExecuteReader(iar))
            {
                executionTime.Start(TimingCategory.Network);

                bool moreResults = false;
                while (!moreResults)
                {
                    // Result sets without columns are skipped; only sets with at least one column
                    // become grids.
                    if (reader.FieldCount > 0)
                    {
                        SetExecutionStatus(SqlExecutionStatus.ReadingResults);
                        DataGridRows rows = new DataGridRows
                        {
                            InterceptXmlPlans = IncludeActualExecutionPlans
                        };
                        // The handler is attached only while this grid is being filled.
                        rows.RowsReturned += DgrRowsReturned;
                        rows.FromDataReader(
                            reader,
                            10000,
                            executionContext.RowLimit,
                            InterceptXmlResultSets,
                            DiscardResults);
                        rows.RowsReturned -= DgrRowsReturned;

                        gridsCollection.AddGrid(rows);
                    }

                    // Every result set the batch returns is read; the loop ends when NextResult
                    // reports no further set.
                    if (!reader.NextResult())
                    {
                        moreResults = true;
                    }
                }
            }
        }

        /// <summary>
        /// The thread execution, where all the action happens.
        /// </summary>
        /// <param name="executionContext">Class holding the execution parameters.</param>
        [CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled.")]
        [CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex.")]
        [CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", Justification = "Not complex.")]
        [CodeAnalysis.SuppressMessage(
            "Microsoft.Reliability",
            "CA2001:AvoidCallingProblematicMethods",
            MessageId = "System.GC.Collect",
            Justification = "Collecting after OutOfMemoryException.")]
        private void ExecuteThread(BatchOutputLog executionContext)
        {
            SqlConnectionStringBuilder connectionStringBuilder;
            try
            {
                connectionStringBuilder = new SqlConnectionStringBuilder(executionContext.ConnectionDetails);
            }
            catch (Exception ex)
            {
                lock (_syncLock)
                {
                    _failureException = ex;
                }

                ExecutionFailed.Raise(this);
                Busy = false;
                return;
            }

            SqlConnection? connection = null;
            // True when the connection string passed to StartExecute differs from
            // _connectionDetails. In that case the finally block disposes the connection and
            // raises ContextSpecificDisconnected. Otherwise the connection is left to
            // DisconnectInternal.
            bool destroyLaterConnections = executionContext.DestroySqlConnectionInThread;
            DataGridsCollection gridsCollection = new DataGridsCollection(
                connectionStringBuilder.DataSource,
                connectionStringBuilder.InitialCatalog);

            // Clears a cancel flag that CancelThread may have set during an earlier execution.
            lock (_syncLock)
            {
                _cancelling = false;
            }

            try
            {
                string databaseName = connectionStringBuilder.InitialCatalog;

                // If the execution continues even through errors, we will store them in a list.
                List<SqlExecutionError> executionErrors = new List<SqlExecutionError>();

                SqlExecutionTimeSpan executionTime = new SqlExecutionTimeSpan();
                executionTime.Start(TimingCategory.Network);

                // Parsing happens before any connection is opened, so a parse failure reaches the
                // general catch with no connection made. ToList gives a fixed list to count and
                // index.
                List<ParsedBatch> batches = BatchParser.ParseBatches(executionContext.Sql, executionContext.BatchSeparator, executionContext.LineNumberOffset).ToList();

                connection = TryCreateOrUseLocalConnection(
                    executionContext.ConnectionDetails,
                    out int connectionProcessId,
                    out string connectionUserName);

                // When the connection cannot be opened, CreateAndOpenConnection has already set
                // LastResult and raised ConnectFailed or ContextSpecificConnectFailed. The finally
                // block still clears Busy.
                if (connection == null)
                {
                    ExecutionFailed.Raise(this);
                    return;
                }

                // Runs before the info-message handler is attached, so messages from this SET
                // never reach the output log. The option applies to every batch of this execution.
                using (SqlCommand cmd = CreateSqlCommand(
                    $"SET STATISTICS PROFILE {(IncludeActualExecutionPlans ? "ON" : "OFF")}",
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                connection.InfoMessage +=
                    new SqlInfoMessageEventHandler(executionContext.InfoMessageHandler);

                executionTime.Start(TimingCategory.Execution);

                // The test transaction is opened before the first batch. OriginalCode reopens it
                // between batches, and the block after the loop rolls it back.
                if (executionContext.TestMode)
                {
#pragma warning disable SA1128
                    using (SqlCommand cmd = new SqlCommand("BEGIN TRANSACTION", connection))
#pragma warning restore SA1128
                    {
                        cmd.ExecuteNonQuery();
                    }
                }

                // Loop through batches, executing them one by one.
                for (int batchIndex = 0; batchIndex < batches.Count(); batchIndex++)
                {
                    ParsedBatch currentBatch = batches[batchIndex];

                    databaseName = OriginalCode(databaseName, executionContext, gridsCollection, executionErrors, connection, currentBatch, batchIndex, batches, executionTime);

                    // Errors accumulate across batches, so once any batch has failed, the loop
                    // stops after that batch. A cancel or a timeout always stops the loop.
                    bool stopRequested;
                    lock (_syncLock)
                    {
                        stopRequested = _cancelling;
                    }

                    if (stopRequested || (StopAfterFirstBatchError && executionErrors.Count > 0))
                    {
                        break;
                    }
                }

                if (executionContext.TestMode)
                {
                    // The SELECT returns 1 when @@TRANCOUNT is already 0, which means the script
                    // itself committed or rolled back the test transaction; that case is recorded
                    // as an error. Otherwise the open transaction is rolled back here, which
                    // undoes the changes still inside it.
                    using (SqlCommand cmd = new SqlCommand(
@"IF @@TRANCOUNT = 0
BEGIN
SELECT 1
END
ELSE
BEGIN
SELECT 0
ROLLBACK TRANSACTION
END", connection))
                    {
                        if ((int)cmd.ExecuteScalar() == 1)
                        {
                            executionErrors.Add(new SqlExecutionError(GridResources.SqlExecutionEngine_TranCountReverted, 0));
                        }
                    }
                }

                executionTime.Stop();

                connection.InfoMessage -= new SqlInfoMessageEventHandler(executionContext.InfoMessageHandler);

                gridsCollection.Messages = executionContext.Output;
                // Local time, not UTC.
                gridsCollection.CompletionTime = DateTime.Now;
                gridsCollection.InError = executionErrors.Count > 0;
                gridsCollection.ExecutionTime = executionTime.ExecutionTime;
                gridsCollection.TotalTime = executionTime.TotalTime;
                gridsCollection.NetworkTime = executionTime.NetworkTime;

                gridsCollection.AddErrors(executionErrors);

                // LastResult is published before the status goes Idle and before any event.
                // Handlers of the status change, ExecutionComplete or ExecutionFailed therefore
                // see this execution's result.
                var lastResult = new SqlExecutionResult(executionContext.ConnectionDetails, executionTime, gridsCollection, databaseName);
                lock (_syncLock)
                {
                    LastResult = lastResult;
                }

                // CancelThread treats Idle as the execution having stopped. The audit and
                // completion events are raised only after this point.
                SetExecutionStatus(SqlExecutionStatus.Idle);
                if (AuditExecutions)
                {
                    ExecutionAuditQueueEvent auditEvent =
                        new ExecutionAuditQueueEvent(
                            new ExecutionAuditEntry(
                            AuditProperties,
                            executionContext.ConnectionDetails,
                            executionContext.Sql,
                            lastResult.MessagesWithInfo,
                            executionErrors,
                            gridsCollection));
                    ExecutionAuditEntry.Raise(this, auditEvent);
                }

                // The comparison ignores case, so a USE that only changes the letter case of the
                // name raises no event.
                if (!string.Equals(databaseName, connectionStringBuilder.InitialCatalog, StringComparison.OrdinalIgnoreCase))
                {
                    DatabaseContextChanged.Raise(this, new DatabaseContextChangedEvent(databaseName, executionContext.ConnectionDetails));
                }

                if (executionErrors.Count > 0)
                {
                    ExecutionFailed.Raise(this);
                }
                else
                {
                    ExecutionComplete.Raise(this);
                }

                // A separate connection is disposed in the finally block instead.
                if (!destroyLaterConnections)
                {
                    DisconnectInternal();
                }
            }
            catch (ThreadAbortException)
            {
                // Aborted, so just set the status and status back to idle and disconnect.
                SetExecutionStatus(SqlExecutionStatus.Idle);
                DisconnectInternal();
            }
            catch (OutOfMemoryException outOfMemoryException)
            {
                // LastResult keeps the value it had before this execution; only _failureException
                // records this failure.
                SetExecutionStatus(SqlExecutionStatus.Idle);
                DisconnectInternal();

                // Request garbage collection to free some memory as much as possible.
                GC.Collect();

                lock (_syncLock)
                {
                    _failureException = outOfMemoryException;
                }

                ExecutionFailed.Raise(this);
            }
            catch (Exception ex)
            {
                // Some other general exception.
                SetExecutionStatus(SqlExecutionStatus.Idle);

                DisconnectInternal();

                lock (_syncLock)
                {
                    gridsCollection = new DataGridsCollection(
                        connectionStringBuilder.DataSource,
                        connectionStringBuilder.InitialCatalog);

                    gridsCollection.ErrorList.Add(
                        new SqlExecutionError(
                            string.Format(
                                CultureInfo.CurrentCulture,
                                GridResources.SqlExecutionEngine_GeneralError,
                                ex.Message),
                            0));

                    LastResult = new SqlExecutionResult(
                        executionContext.ConnectionDetails,
                        new SqlExecutionTimeSpan(),
                        gridsCollection,
                        connectionStringBuilder.InitialCatalog);

                    _failureException = ex;
                }

                ExecutionFailed.Raise(this);
            }
            finally
            {
                // Runs on every path, including a thread abort. Busy is cleared last, so a caller
                // that sees Busy false finds the execution connection already released.
                lock (_syncLock)
                {
                    _currentExecutionConnection = null;
                    _currentExecutionSpid = 0;
                    _connectionUser = string.Empty;
                }

                if (destroyLaterConnections)
                {
                    if (connection != null)
                    {
                        connection.Dispose();
                    }

                    ContextSpecificDisconnected.Raise(this);
                }

                Busy = false;
            }
        }


        /// <summary>
        /// Creates a SqlCommand object with the specified settings.
        /// </summary>
        /// <param name="command">The SQL command.</param>
        /// <param name="connection">The SQL connection.</param>
        /// <returns>A SqlCommand object.</returns>
        [CodeAnalysis.SuppressMessage(
            "Microsoft.Security",
            "CA2100:Review SQL queries for security vulnerabilities",
            Justification = "Reviewed.")]
        private SqlCommand CreateSqlCommand(string command, SqlConnection connection)
        {
            SqlCommand? cmd = null;
            try
            {
                cmd = new SqlCommand(command, connection);
                cmd.CommandType = CommandType.Text;
                cmd.CommandTimeout = ExecutionTimeout;
                return cmd;
            }
            catch (Exception)
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                }

                throw;
            }
        }

        /// <summary>
        /// Modifies the incoming connection string to set AsynchronousProcessing to allow
        /// for cancelling, and to disable pooling when requested.
        /// </summary>
        /// <param name="connectionString">The original connection string.</param>
        /// <returns>The modified connection string.</returns>
        private string ModifyConnectionString(string connectionString)
        {
            // On .NET Framework 4.0, BeginExecuteReader requires AsynchronousProcessing. Without
            // it, a batch could not be started asynchronously and so could not be polled or
            // cancelled. Pooling is only ever turned off here, never on, so Pooling=false in the
            // incoming string is kept.
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(connectionString)
            {
                AsynchronousProcessing = true
            };

            if (ConnectionPoolingDisabled)
            {
                builder.Pooling = false;
            }

            return builder.ConnectionString;
        }

        /// <summary>
        /// Runs one parsed batch as many times as its RepetitionCount. It returns the database name
        /// current on the connection afterwards, and ExecuteThread passes that into the next call.
        /// Errors are added to executionErrors instead of being thrown, except a
        /// ThreadAbortException.
        /// </summary>
        [CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled.")]
        private string OriginalCode(string databaseName, BatchOutputLog executionContext, DataGridsCollection gridsCollection, List<SqlExecutionError> executionErrors, SqlConnection connection, ParsedBatch currentBatch, int batchIndex, List<ParsedBatch> batches, SqlExecutionTimeSpan executionTime)
        {
            string lastUsedDatabaseName = databaseName;

            // Execute the batch as many times as it is repeated.
            int batchRepetitions = currentBatch.RepetitionCount;
            // With a RepetitionCount of 0 the batch is not run at all, and the database name
            // passes through unchanged.
            for (int batchRepetitionCount = 0; batchRepetitionCount < batchRepetitions; batchRepetitionCount++)
            {
                using (SqlCommand cmd = CreateSqlCommand(currentBatch.BatchSql, connection))
                {
                    cmd.StatementCompleted +=
                        new StatementCompletedEventHandler(executionContext.StatementCompletedHandler);

                    Stopwatch batchExecutionTimoutWatch = new Stopwatch();
                    try
                    {
                        // Batch numbers are reported 1-based: index 2 of 5 batches is reported as
                        // batch 3 of 5. Every repetition of a batch reports the same number.
                        BatchStarting.Raise(this, new BatchStartingEvent(batchIndex + 1, batches.Count));
                        SetExecutionStatus(SqlExecutionStatus.Executing);

                        executionContext.AddStartOfBatch(
                            currentBatch,
                            batchIndex + 1,
                            batchRepetitionCount,
                            batchRepetitions);

                        // Start execution on a background thread.
                        executionTime.Start(TimingCategory.Execution);

                        batchExecutionTimoutWatch.Start();
                        IAsyncResult iar = cmd.BeginExecuteReader();

                        // ExecutionTimeout is in seconds and the wait loop works in milliseconds,
                        // so the default of 30 becomes 30000. A value of 0 or below turns the
                        // client-side limit off, because WaitForExecution only times out when the
                        // limit is above zero.
                        int executionTimeoutMS = executionContext.ExecutionTimeout * 1000;
                        // Wait until done executing (or canceled / timed out).
                        if (WaitForExecution(executionContext, connection, executionTimeoutMS, batchExecutionTimoutWatch, iar, cmd))
                        {
                            // After a cancel or a timeout, the results of this batch are not read
                            // and no end-of-batch entry is written.
                            executionErrors.Add(new SqlExecutionError(GridResources.SqlExecutionEngine_ExecutionStopped, currentBatch.StartLineNumber));
                            return lastUsedDatabaseName;
                        }

                        ExecuteCommandAndGetResult(executionContext, gridsCollection, executionTime, cmd, iar);

                        executionContext.AddEndOfBatch(batchIndex + 1, batchExecutionTimoutWatch.ElapsedMilliseconds, false, batchRepetitionCount, batchRepetitions);

                        batchExecutionTimoutWatch.Stop();
                    }
                    catch (ThreadAbortException)
                    {
                        // The abort comes from CancelThread. In test mode the transaction is
                        // rolled back before the connection is released. The abort is raised again
                        // when this catch block ends, so ExecuteThread's ThreadAbortException
                        // handler and its finally block still run.
                        if (executionContext.TestMode)
                        {
                            using (SqlCommand rollbackCmd = new SqlCommand("ROLLBACK TRANSACTION", connection))
                            {
                                int _ = rollbackCmd.ExecuteNonQuery();
                            }
                        }

                        DisconnectInternal();
                        return lastUsedDatabaseName;
                    }
                    catch (SqlException sqlEx)
                    {
                        // Okay, we got an exception in the mix. First add the received errors indiviually to the execution
                        // error list.
                        foreach (SqlError error in sqlEx.Errors)
                        {
                            // Each SqlError is kept separately together with its batch, so each
                            // can be placed at its own line. Execution then goes on with the next
                            // repetition. ExecuteThread goes on with the next batch unless
                            // StopAfterFirstBatchError is set.
                            executionErrors.Add(new SqlExecutionError(error, currentBatch));
                        }

                        // Now add summary and end batch notice.
                        executionContext.AddEndOfBatch(
                            batchIndex + 1,
                            batchExecutionTimoutWatch.ElapsedMilliseconds,
                            true,
                            batchRepetitionCount,
                            batchRepetitions);
                    }
                    catch (Exception ex)
                    {
                        // Some other general exception.
                        executionErrors.Add(new SqlExecutionError(ex.Message, currentBatch.StartLineNumber));

                        executionContext.AddEndOfBatch(
                            batchIndex + 1,
                            batchExecutionTimoutWatch.ElapsedMilliseconds,
                            true,
                            batchRepetitionCount,
                            batchRepetitions);
                    }

                    // Read after every run, failed or not, so a USE inside the script carries into
                    // the returned name and from there to DatabaseContextChanged.
                    lastUsedDatabaseName = cmd.Connection.Database;
                }
            }

            // Sometimes a connection will get killed by an error and for this
            // call to work, there would need to be some rebuilding of the connection.
            // We don't know how to repair connections yet, and it doesn't happen enough
            // to worry about yet.
            if (executionContext.TestMode &&
                batchIndex < batches.Count - 1)
            {
                // Begin a transaction in testing mode. On commits and rollbacks this will get cleaned up,
                // but if it's a new transaction.. start a new one.
                using (SqlCommand cmd = new SqlCommand(@"IF @@TRANCOUNT = 0
BEGIN
BEGIN TRANSACTION
SELECT 1
END
ELSE
BEGIN
SELECT 0
END", connection))
                {
                    // If the batch just run ended the test transaction, a new one is started so
                    // that later batches still run inside a transaction. The SELECT returns 1 in
                    // that case, and it is recorded as an error against this batch. The last batch
                    // is skipped because ExecuteThread does the final check: with 3 batches, this
                    // check runs after indices 0 and 1.
                    if ((int)cmd.ExecuteScalar() == 1)
                    {
                        executionErrors.Add(new SqlExecutionError(GridResources.SqlExecutionEngine_TranCountReverted, currentBatch.StartLineNumber));
                    }
                }
            }

            if (StopAfterFirstBatchError == true)
            {
                if (executionErrors.Count > 0)
                {
                    // The stop message is added only once, because ExecuteThread leaves its loop
                    // on the same non-empty list.
                    executionErrors.Add(new SqlExecutionError(GridResources.SqlExecutionEngine_ExecutionStopped, currentBatch.StartLineNumber));
                    return lastUsedDatabaseName;
                }
            }

            return lastUsedDatabaseName;
        }

        /// <summary>
        /// Applies the environment settings as separate SET commands on a newly opened connection.
        /// SET options last for the session, so they hold for every later batch on that connection,
        /// including a reused main connection. When SetEnvironmentSettingsOnConnect is false,
        /// nothing is sent and the server defaults apply.
        /// </summary>
        [CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex.")]
        private void PerformSets(ServerEnvironmentSettings settings, SqlConnection connection)
        {
            if (settings.SetEnvironmentSettingsOnConnect)
            {
                // Numbers are formatted with the invariant culture, so the SQL gets plain digits
                // whatever the thread culture is. ROWCOUNT 0 means no row limit.
                using (SqlCommand cmd = CreateSqlCommand(
                    "SET ROWCOUNT " + settings.RowCount.ToString(CultureInfo.InvariantCulture),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET TEXTSIZE " + settings.TextSize.ToString(CultureInfo.InvariantCulture),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET NOCOUNT " + (settings.NoCount ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                // If NOEXEC, PARSEONLY or SHOWPLAN_TEXT is turned on here, later batches on this
                // connection are not run as normal queries.
                using (SqlCommand cmd = CreateSqlCommand(
                    "SET NOEXEC " + (settings.NoExec ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET PARSEONLY " + (settings.ParseOnly ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET CONCAT_NULL_YIELDS_NULL " + (settings.ConcatNullYieldsNull ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET ARITHABORT " + (settings.ArithAbort ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET SHOWPLAN_TEXT " + (settings.ShowPlanText ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET STATISTICS TIME " + (settings.StatisticsTime ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET STATISTICS IO " + (settings.StatisticsIo ? "ON" : "OFF"),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET TRANSACTION ISOLATION LEVEL " + settings.TransactionIsolationLevel.GetSql(),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET DEADLOCK_PRIORITY " + settings.DeadlockPriority.GetSql(),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET LOCK_TIMEOUT " + settings.LockTimeout.ToString(CultureInfo.InvariantCulture),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                using (SqlCommand cmd = CreateSqlCommand(
                    "SET QUERY_GOVERNOR_COST_LIMIT " + settings.QueryGovernorCostLimit.ToString(
                    CultureInfo.InvariantCulture),
                    connection))
                {
                    cmd.ExecuteNonQuery();
                }

                // ANSI_DEFAULTS ON already switches on the individual ANSI options of the else
                // branch, so those are only sent one by one when it is off.
                if (settings.AnsiDefaults)
                {
#pragma warning disable SA1128
                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET ANSI_DEFAULTS ON",
#pragma warning restore SA1128
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }
                }
                else
                {
                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET QUOTED_IDENTIFIER " + (settings.QuotedIdentifier ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET IMPLICIT_TRANSACTIONS " + (settings.ImplicitTransactions ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET CURSOR_CLOSE_ON_COMMIT " + (settings.CursorCloseOnCommit ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET ANSI_PADDING " + (settings.AnsiPadding ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET ANSI_WARNINGS " + (settings.AnsiWarnings ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET ANSI_NULLS " + (settings.AnsiNulls ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    using (SqlCommand cmd = CreateSqlCommand(
                        "SET ANSI_NULL_DFLT_ON " + (settings.AnsiNullDefaultOn ? "ON" : "OFF"),
                        connection))
                    {
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Sets the ExecutionStatus property.
        /// </summary>
        /// <param name="newStatus">The new status to set.</param>
        private void SetExecutionStatus(SqlExecutionStatus newStatus)
        {
            bool statusChanged = false;
            lock (_syncLock)
            {
                if (_executionStatus != newStatus)
                {
                    _executionStatus = newStatus;
                    statusChanged = true;
                    // Going Idle drops _thread, which is why CancelThread calls SafeAbort before
                    // it sets Idle.
                    if (_executionStatus == SqlExecutionStatus.Idle)
                    {
                        _thread = null;
                    }
                }
            }

            // As with Busy, the event is raised outside the lock and only on an actual change.
            if (statusChanged)
            {
                ExecutionStatusChanged.Raise(this);
            }
        }

        /// <summary>
        /// Parses the SQL into batches, and then calls
        /// the SyntaxCheckThread method to check them.
        /// </summary>
        /// <param name="sql">The full SQL to check.</param>
        private void SqlSyntaxCheckThread(string sql)
        {
            List<SqlExecutionError> errors = new List<SqlExecutionError>();
            try
            {
                // Only a SqlException is caught here. On every other path, SyntaxCheckThread
                // raises SyntaxCheckComplete itself.
                SyntaxCheckThread(BatchParser.ParseBatches(sql, _batchSeparator!));
            }
            catch (SqlException ex)
            {
                errors.Add(new SqlExecutionError(ex.Message, 0));

                Busy = false;
                SetExecutionStatus(SqlExecutionStatus.Idle);
                SyntaxCheckComplete.Raise(this, new SyntaxCheckEventArgs(errors));
            }
        }

        /// <summary>
        /// Checks the syntax of the batch being sent.
        /// </summary>
        /// <param name="batches">The list of batches to check.</param>
        [CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled.")]
        private void SyntaxCheckThread(IEnumerable<ParsedBatch> batches)
        {
            List<SqlExecutionError> errors = new List<SqlExecutionError>();

            try
            {
                // Uses its own connection, opened and disposed for this check only, so PARSEONLY
                // never reaches the main connection. The environment settings are not applied to
                // this connection.
                using (SqlConnection connection = new SqlConnection(ModifyConnectionString(ConnectionDetails!)))
                {
                    connection.Open();
                    // With PARSEONLY on, the server parses each batch without compiling or running
                    // it. A batch that would only fail at compile time, for example on a missing
                    // object, is reported without errors.
                    using (SqlCommand cmd = CreateSqlCommand("SET PARSEONLY ON;\r\n", connection))
                    {
                        cmd.ExecuteNonQuery();
                    }

                    foreach (ParsedBatch batch in batches)
                    {
                        using (SqlCommand cmd = CreateSqlCommand(batch.BatchSql, connection))
                        {
                            // A failing batch does not stop the check: every batch is sent and all
                            // errors are collected.
                            try
                            {
                                cmd.ExecuteNonQuery();
                            }
                            catch (SqlException sqlEx)
                            {
                                // Okay, we got an exception in the mix. First add the received errors individually to the execution
                                // error list.
                                foreach (SqlError error in sqlEx.Errors)
                                {
                                    errors.Add(new SqlExecutionError(error, batch));
                                }
                            }
                            catch (Exception ex)
                            {
                                // Some other general exception.
                                errors.Add(new SqlExecutionError(ex.Message, batch.StartLineNumber));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                errors.Add(new SqlExecutionError(ex.Message, 0));
            }

            // SyntaxCheckComplete is raised on every path, with an empty list when every batch
            // parsed.
            Busy = false;
            SetExecutionStatus(SqlExecutionStatus.Idle);
            SyntaxCheckComplete.Raise(this, new SyntaxCheckEventArgs(errors));
        }

        /// <summary>
        /// Execution waiting loop; monitors the wait times and the cancel event.
        /// </summary>
        /// <param name="executionContext">The execution thread context object.</param>
        /// <param name="connection">The sql connection involved in the execution.</param>
        /// <param name="executionTimeoutMS">The execution time out, in milliseconds.</param>
        /// <param name="iar">The ADO IAsyncResult instance.</param>
        /// <param name="executionTimeoutStopwatch">Stopwatch object responsible for timings.</param>
        /// <param name="cmd">The command to wait for.</param>
        /// <returns>True if waiting is to be stopped.</returns>
        private bool WaitForExecution(
            BatchOutputLog executionContext,
            SqlConnection connection,
            int executionTimeoutMS,
            Stopwatch executionTimeoutStopwatch,
            IAsyncResult iar,
            IDbCommand cmd)
        {
            while (!iar.IsCompleted)
            {
                bool cancelling;
                lock (_syncLock)
                {
                    cancelling = _cancelling;
                }

                // The cancel flag is checked before the timeout. When both hold on the same pass,
                // the batch is treated as cancelled and ExecutionTimedOut is not raised.
                if (cancelling)
                {
                    // Cancel the batch execution.
                    SetExecutionStatus(SqlExecutionStatus.Canceling);
                    cmd.Cancel();
                    // Status goes from Canceling to Idle as soon as Cancel returns. CancelThread
                    // polls for this Idle status, so it can raise ExecutionAborted without
                    // aborting the thread at its five-second limit.
                    SetExecutionStatus(SqlExecutionStatus.Idle);

                    // In test mode, the open test transaction is rolled back on the same
                    // connection right after the cancel, before control returns to the batch loop.
                    if (executionContext.TestMode)
                    {
                        using (SqlCommand rollbackCmd = new SqlCommand("ROLLBACK TRANSACTION", connection))
                        {
                            rollbackCmd.ExecuteNonQuery();
                        }
                    }

                    return true;
                }

                // The batch is started with BeginExecuteReader, and SqlCommand.CommandTimeout does
                // not apply to that call, so this stopwatch check is what enforces the per-batch
                // limit. The stopwatch starts just before BeginExecuteReader and the loop ends
                // once the server is done, so time spent reading results afterwards is not
                // counted.
                if ((executionTimeoutStopwatch.ElapsedMilliseconds > executionTimeoutMS) &&
                    (executionTimeoutMS > 0))
                {
                    // Cancel the batch execution.
                    SetExecutionStatus(SqlExecutionStatus.Canceling);
                    cmd.Cancel();
                    SetExecutionStatus(SqlExecutionStatus.Idle);

                    lock (_syncLock)
                    {
                        _cancelling = true;
                    }

                    ExecutionTimedOut.Raise(this);

                    if (executionContext.TestMode)
                    {
                        using (SqlCommand rollbackCmd = new SqlCommand("ROLLBACK TRANSACTION", connection))
                        {
                            rollbackCmd.ExecuteNonQuery();
                        }
                    }

                    return true;
                }

                // Polls every millisecond. The execution thread stays in this loop for the whole
                // server-side run of the batch.
                Thread.Sleep(1);
            }

            return false;
        }
    }
}
