/*
 * Places a SqlExecutionEngine behind a Windows Forms Control so a form can host it, configure it
 * and listen to it. The control owns one engine, created with the control; each public property
 * and method passes straight through to it, and Dispose releases it. The constructor subscribes a
 * private handler to each engine event, and each handler re-raises the matching public event with
 * the control as sender, going through InvokeSafe when InvokeRequired reports a call from another
 * thread. The engine-backed properties are hidden from the designer, so they must be set from
 * code.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;
using GarbeNix.Common.Sql.Batching;
using GarbeNix.Common.Sql.Events;
using GarbeNix.Common.Sql.Execution;

namespace GarbeNix.UI.Sql.Execution
{
    public class SqlExecutionEngineControl : Control
    {
        /// <summary>
        /// The single engine behind this control; being readonly, it stays the same instance the
        /// constructor subscribed to for the control's whole lifetime, and it is the object Dispose
        /// releases.
        /// </summary>
        private readonly SqlExecutionEngine _executionEngine = new SqlExecutionEngine();

        public SqlExecutionEngineControl()
        {
            // All nineteen engine events are hooked here, before any caller can reach the engine
            // through Connect or StartExecute, so every engine notification already has a handler
            // attached; each handler forwards to the like-named public event declared below.
            _executionEngine.ExecutionAuditEntry += ExecutionEngineExecutionAuditEntry;
            _executionEngine.ExecutionStatusChanged += ExecutionEngineExecutionStatusChanged;
            _executionEngine.Connected += ExecutionEngineConnected;
            _executionEngine.Disconnected += ExecutionEngineDisconnected;
            _executionEngine.RowsReturned += ExecutionEngineRowsReturned;
            _executionEngine.ExecutionComplete += ExecutionEngineExecutionComplete;
            _executionEngine.ExecutionAborted += ExecutionEngineExecutionAborted;
            _executionEngine.ExecutionFailed += ExecutionEngineExecutionFailed;
            _executionEngine.ExecutionTimedOut += ExecutionEngineExecutionTimedOut;
            _executionEngine.BatchStarting += ExecutionEngineBatchStarting;
            _executionEngine.DatabaseContextChanged += ExecutionEngineDatabaseContextChanged;
            _executionEngine.Connecting += ExecutionEngineConnecting;
            _executionEngine.ConnectFailed += ExecutionEngineConnectFailed;
            _executionEngine.SyntaxCheckComplete += ExecutionEngineSyntaxCheckComplete;
            _executionEngine.ContextSpecificConnected += ExecutionEngineContextSpecificConnected;
            _executionEngine.ContextSpecificConnecting += ExecutionEngineContextSpecificConnecting;
            _executionEngine.ContextSpecificDisconnected += ExecutionEngineContextSpecificDisconnected;
            _executionEngine.ContextSpecificConnectFailed += ExecutionEngineContextSpecificConnectFailed;
            _executionEngine.BusyChanged += ExecutionEngineBusyChanged;
        }

        /// <summary>
        /// These events mirror the engine's one for one and are raised only by the private handlers
        /// at the end of the class, always with this control as sender rather than the engine.
        /// </summary>
        public event EventHandler<BatchStartingEvent> BatchStarting;
        public event EventHandler<EventArgs> BusyChanged;
        public event EventHandler<EventArgs> Connected;
        public event EventHandler<EventArgs> ConnectFailed;
        public event EventHandler<EventArgs> Connecting;
        public event EventHandler<DatabaseConnectionDetailsEventArgs> ContextSpecificConnected;
        public event EventHandler<DatabaseConnectionDetailsEventArgs> ContextSpecificConnectFailed;
        public event EventHandler<DatabaseConnectionDetailsEventArgs> ContextSpecificConnecting;
        public event EventHandler<EventArgs> ContextSpecificDisconnected;
        public event EventHandler<DatabaseContextChangedEvent> DatabaseContextChanged;
        public event EventHandler<EventArgs> Disconnected;
        public event EventHandler<EventArgs> ExecutionAborted;
        public event EventHandler<ExecutionAuditQueueEvent> ExecutionAuditEntry;
        public event EventHandler<EventArgs> ExecutionComplete;
        public event EventHandler<EventArgs> ExecutionFailed;
        public event EventHandler<EventArgs> ExecutionStatusChanged;
        public event EventHandler<EventArgs> ExecutionTimedOut;
        public event EventHandler<RowsReturnedEvent> RowsReturned;
        public event EventHandler<SyntaxCheckEventArgs> SyntaxCheckComplete;

        /// <summary>
        /// Hidden serialization plus Browsable(false) keep this and the other engine-backed
        /// properties out of the property grid and out of designer-generated code, so their values
        /// are never written into InitializeComponent and have to be assigned at run time.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool AuditExecutions
        {
            // Reads and writes go straight to the engine with no local copy, so the value seen
            // here is always the engine's current one.
            get { return _executionEngine.AuditExecutions; }
            set { _executionEngine.AuditExecutions = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ExecutionAuditProperties AuditProperties
        {
            get { return _executionEngine.AuditProperties; }
            set { _executionEngine.AuditProperties = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public string BatchSeparator
        {
            get { return _executionEngine.BatchSeparator; }
            set { _executionEngine.BatchSeparator = value; }
        }

        /// <summary>
        /// Read-only view of the engine's busy flag; subscribe to BusyChanged instead of polling,
        /// since that event is forwarded each time the engine raises it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool Busy => _executionEngine.Busy;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public string ConnectionDetails
        {
            // Held by the engine, not the control; the three-argument StartExecute overload passes
            // a separate connectionDetails value of its own.
            get { return _executionEngine.ConnectionDetails; }
            set { _executionEngine.ConnectionDetails = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ConnectionPreference ConnectionHandlingPreference
        {
            get { return _executionEngine.ConnectionHandlingPreference; }
            set { _executionEngine.ConnectionHandlingPreference = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool ConnectionPoolingDisabled
        {
            get { return _executionEngine.ConnectionPoolingDisabled; }
            set { _executionEngine.ConnectionPoolingDisabled = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool DiscardResults
        {
            get { return _executionEngine.DiscardResults; }
            set { _executionEngine.DiscardResults = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ServerEnvironmentSettings EnvironmentSettings
        {
            get { return _executionEngine.EnvironmentSettings; }
            set { _executionEngine.EnvironmentSettings = value; }
        }

        /// <summary>
        /// The control offers no way to set the status; it can only be read here and followed
        /// through the forwarded ExecutionStatusChanged event.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public SqlExecutionStatus ExecutionStatus => _executionEngine.ExecutionStatus;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public int ExecutionTimeout
        {
            get { return _executionEngine.ExecutionTimeout; }
            set { _executionEngine.ExecutionTimeout = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool IncludeActualExecutionPlans
        {
            get { return _executionEngine.IncludeActualExecutionPlans; }
            set { _executionEngine.IncludeActualExecutionPlans = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool InterceptXmlResultSets
        {
            get { return _executionEngine.InterceptXmlResultSets; }
            set { _executionEngine.InterceptXmlResultSets = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool IsConnected => _executionEngine.IsConnected;

        /// <summary>
        /// Passes through the engine's Exception object; the forwarded ExecutionFailed event
        /// carries only EventArgs.Empty, so handlers wanting the failure detail read it from here.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public Exception LastExecutionFailure => _executionEngine.LastExecutionFailure;

        /// <summary>
        /// The forwarded ExecutionComplete args are EventArgs.Empty as well, so any result data is
        /// read back through this property.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public SqlExecutionResult LastResult => _executionEngine.LastResult;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public int RowLimit
        {
            get { return _executionEngine.RowLimit; }
            set { _executionEngine.RowLimit = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public int ServerProcessId => _executionEngine.ServerProcessId;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public string ServerUserName => _executionEngine.ServerUserName;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool StopAfterFirstBatchError
        {
            get { return _executionEngine.StopAfterFirstBatchError; }
            set { _executionEngine.StopAfterFirstBatchError = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool TestMode
        {
            get { return _executionEngine.TestMode; }
            set { _executionEngine.TestMode = value; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool UseBatchBanners
        {
            get { return _executionEngine.UseBatchBanners; }
            set { _executionEngine.UseBatchBanners = value; }
        }

        /// <summary>
        /// The commands are one-line delegations; the control adds no locking, thread switching or
        /// state checks of its own, so the engine alone decides what a call means when, for
        /// example, nothing is running or no connection is open.
        /// </summary>
        public void CancelExecution()
        {
            _executionEngine.CancelExecution();
        }

        public void ClearReferences()
        {
            _executionEngine.ClearReferences();
        }

        public void Connect()
        {
            _executionEngine.Connect();
        }

        public void Disconnect()
        {
            _executionEngine.Disconnect();
        }

        /// <summary>
        /// Returns the engine's bool unchanged; sql is not checked here, so null or empty text
        /// reaches the engine exactly as given.
        /// </summary>
        public bool StartExecute(string sql)
        {
            return _executionEngine.StartExecute(sql);
        }

        /// <summary>
        /// Also hands the engine a lineNumberOffset and a connectionDetails value for this call;
        /// both are passed through without checks.
        /// </summary>
        public bool StartExecute(string sql, int lineNumberOffset, string connectionDetails)
        {
            return _executionEngine.StartExecute(sql, lineNumberOffset, connectionDetails);
        }

        public void StartSyntaxCheck(string sql)
        {
            _executionEngine.StartSyntaxCheck(sql);
        }

        /// <summary>
        /// The batch sequence is passed on as the same reference and is not enumerated here, so a
        /// lazy sequence is first evaluated by the engine.
        /// </summary>
        public void StartSyntaxCheck(System.Collections.Generic.IEnumerable<ParsedBatch> batches)
        {
            _executionEngine.StartSyntaxCheck(batches);
        }

        protected override void Dispose(bool disposing)
        {
            // The engine is disposed on every call, whether disposing is true or false, and before
            // base.Dispose runs, so it is already gone when the control's own disposal proceeds.
            _executionEngine.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Every handler below follows this shape. InvokeRequired is true when the engine raises
        /// its event on a thread other than the one that created the control's handle; then the
        /// raise is wrapped in a lambda and handed to InvokeSafe, and the return stops the same
        /// event from also being raised on the engine's thread. Otherwise the event is raised
        /// directly on the current thread. Here the engine's BatchStarting args are passed on as
        /// received.
        /// </summary>
        private void ExecutionEngineBatchStarting(object sender, BatchStartingEvent e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => BatchStarting.Raise(this, e));
                return;
            }
            BatchStarting.Raise(this, e);
        }

        /// <summary>
        /// Unlike BatchStarting, the incoming e is ignored and EventArgs.Empty is sent, so
        /// subscribers learn only that the busy state changed and must read Busy for the new value.
        /// </summary>
        private void ExecutionEngineBusyChanged(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => BusyChanged.Raise(this, EventArgs.Empty));
                return;
            }
            BusyChanged.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// Connected, ConnectFailed and Connecting all send EventArgs.Empty, so any connection
        /// details must be read from properties such as IsConnected, ServerProcessId and
        /// ServerUserName.
        /// </summary>
        private void ExecutionEngineConnected(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => Connected.Raise(this, EventArgs.Empty));
                return;
            }
            Connected.Raise(this, EventArgs.Empty);
        }

        private void ExecutionEngineConnectFailed(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ConnectFailed.Raise(this, EventArgs.Empty));
                return;
            }
            ConnectFailed.Raise(this, EventArgs.Empty);
        }

        private void ExecutionEngineConnecting(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => Connecting.Raise(this, EventArgs.Empty));
                return;
            }
            Connecting.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// The context-specific connect events keep the engine's DatabaseConnectionDetailsEventArgs
        /// and pass them on, unlike the plain Connected, Connecting and ConnectFailed events.
        /// </summary>
        private void ExecutionEngineContextSpecificConnected(object sender, DatabaseConnectionDetailsEventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ContextSpecificConnected.Raise(this, e));
                return;
            }
            ContextSpecificConnected.Raise(this, e);
        }

        private void ExecutionEngineContextSpecificConnectFailed(object sender, DatabaseConnectionDetailsEventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ContextSpecificConnectFailed.Raise(this, e));
                return;
            }
            ContextSpecificConnectFailed.Raise(this, e);
        }

        private void ExecutionEngineContextSpecificConnecting(object sender, DatabaseConnectionDetailsEventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ContextSpecificConnecting.Raise(this, e));
                return;
            }
            ContextSpecificConnecting.Raise(this, e);
        }

        /// <summary>
        /// ContextSpecificDisconnected is the one context-specific event declared with plain
        /// EventArgs; whatever the engine sends is replaced by EventArgs.Empty.
        /// </summary>
        private void ExecutionEngineContextSpecificDisconnected(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ContextSpecificDisconnected.Raise(this, EventArgs.Empty));
                return;
            }
            ContextSpecificDisconnected.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// DatabaseContextChangedEvent args are forwarded as received, through the same thread
        /// check.
        /// </summary>
        private void ExecutionEngineDatabaseContextChanged(object sender, DatabaseContextChangedEvent e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => DatabaseContextChanged.Raise(this, e));
                return;
            }
            DatabaseContextChanged.Raise(this, e);
        }

        private void ExecutionEngineDisconnected(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => Disconnected.Raise(this, EventArgs.Empty));
                return;
            }
            Disconnected.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// Aborted, Complete, Failed, StatusChanged and TimedOut all reach subscribers as
        /// EventArgs.Empty; the outcome detail is available only through ExecutionStatus,
        /// LastResult and LastExecutionFailure.
        /// </summary>
        private void ExecutionEngineExecutionAborted(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ExecutionAborted.Raise(this, EventArgs.Empty));
                return;
            }
            ExecutionAborted.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// Audit entries keep their ExecutionAuditQueueEvent args; on the InvokeSafe path the
        /// lambda captures e, so the value handed over is the one the engine raised.
        /// </summary>
        private void ExecutionEngineExecutionAuditEntry(object sender, ExecutionAuditQueueEvent e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ExecutionAuditEntry.Raise(this, e));
                return;
            }
            ExecutionAuditEntry.Raise(this, e);
        }

        private void ExecutionEngineExecutionComplete(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ExecutionComplete.Raise(this, EventArgs.Empty));
                return;
            }
            ExecutionComplete.Raise(this, EventArgs.Empty);
        }

        private void ExecutionEngineExecutionFailed(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ExecutionFailed.Raise(this, EventArgs.Empty));
                return;
            }
            ExecutionFailed.Raise(this, EventArgs.Empty);
        }

        private void ExecutionEngineExecutionStatusChanged(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ExecutionStatusChanged.Raise(this, EventArgs.Empty));
                return;
            }
            ExecutionStatusChanged.Raise(this, EventArgs.Empty);
        }

        private void ExecutionEngineExecutionTimedOut(object sender, EventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ExecutionTimedOut.Raise(this, EventArgs.Empty));
                return;
            }
            ExecutionTimedOut.Raise(this, EventArgs.Empty);
        }

        /// <summary>
        /// RowsReturned keeps the engine's RowsReturnedEvent; nothing here filters or counts rows,
        /// so RowLimit and DiscardResults can take effect only inside the engine.
        /// </summary>
        private void ExecutionEngineRowsReturned(object sender, RowsReturnedEvent e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => RowsReturned.Raise(this, e));
                return;
            }
            RowsReturned.Raise(this, e);
        }

        /// <summary>
        /// The last forwarder: SyntaxCheckEventArgs go to subscribers as received, with the control
        /// as sender.
        /// </summary>
        private void ExecutionEngineSyntaxCheckComplete(object sender, SyntaxCheckEventArgs e)
        {
            if (InvokeRequired)
            {
                this.InvokeSafe(() => SyntaxCheckComplete.Raise(this, e));
                return;
            }
            SyntaxCheckComplete.Raise(this, e);
        }
    }
}
