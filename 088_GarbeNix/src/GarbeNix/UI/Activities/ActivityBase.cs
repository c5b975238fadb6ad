/*
 * Provides the shared run-and-cancel lifecycle for activities. Run subscribes to the root message
 * node's Updated event so its notifications are re-raised as StatusUpdated, then adds a start
 * message and records the calling thread. It then calls the subclass's RunProcessInternal, adds a
 * completion message chosen by the root node's resulting message type, and unsubscribes in a
 * finally block. Cancel goes through CancelInternal, which by default aborts the thread recorded
 * by Run, so it only has a thread to act on once Run has begun. Subclasses report progress through
 * OnProgressUpdated and may fill ActivityMetadata with server and database names parsed from a
 * connection string.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Events;
using GarbeNix.Common.Messages;
using System.Threading;
using GarbeNix.Common.Helper;
using System.Data;
using ActivityLogs;

namespace GarbeNix.UI.Activities
{
    public abstract class ActivityBase : IActivity
    {
        #region Constants

        /// <summary>
        /// Connection-string keywords recognised by SetConnectionStringMetadata, compared
        /// case-insensitively, so "SERVER" and "server" both count as a server name.
        /// </summary>
        const string DATABASE_NAME = "database";
        const string DATABASE_NAME_KEY = "DatabaseName";
        const string INITIAL_CATALOG = "Initial Catalog";
        const string NAME_KEY = "Name";
        const string NETWORK_ADDRESS = "network address";
        const string ADDRESS = "address";
        const string ADDR = "addr";
        const string DATA_SOURCE = "Data Source";
        const string SERVER = "server";
        const string SERVER_NAME_KEY = "ServerName";

        #endregion

        #region Instance Fields

        /// <summary>
        /// Assigned by Run to the thread that calls it and null before that; this is the thread the
        /// default CancelInternal aborts.
        /// </summary>
        Thread executingThread;
        EventHandler<ProgressEventArgs> progressUpdated;
        EventHandler<EventArgs> statusUpdated;
        ActivityMessageNode rootMessageNodeValue;
        string titleValue;

        #endregion

        #region Constructor

        protected ActivityBase(Guid activityId, string title)
        {
            this.ActivityId = activityId;
            this.Title = title;
            this.RootMessageNode = new ActivityMessageNode(title, StatusMessageType.Information);
            // The case-insensitive comparer makes "servername" and "ServerName" address the same
            // entry.
            this.ActivityMetadata = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        }

        #endregion

        #region Properties
        
        public Guid ActivityId { get; private set; }

        public IDictionary<string, object> ActivityMetadata { get; private set; }

        public virtual bool CanCancel
        {
            get { return true; }
        }

        public string LastStatusMessage
        {
            get { return this.RootMessageNode.LastDescendant; }
        }

        public int LastStatusMessageLevel
        {
            get { return this.RootMessageNode.LastDescendantLevel; }
        }
        
        public abstract bool ShowsProgress { get; }
        
        public ActivityMessageNode RootMessageNode
        {
            get { return this.rootMessageNodeValue; }
            private set { this.rootMessageNodeValue = value; }
        }

        public bool ShouldAutoClose { get; protected set; }

        public string Title
        {
            get { return this.titleValue; }
            private set { this.titleValue = value; }
        }

        #endregion

        #region Members

        protected abstract void RunProcessInternal();

        protected virtual void CancelInternal()
        {
            // Acts on the thread captured in Run; subclasses whose work runs on another thread can
            // override this.
            this.executingThread.SafeAbort();
        }
        #endregion

        #region IActivity Members

        public ActivityMessageNode AddRootMessage(string message, StatusMessageType type)
        {
            return this.RootMessageNode.Add(message, type);
        }

        public event EventHandler<ProgressEventArgs> ProgressUpdated
        {
            add { this.progressUpdated += value; }
            remove { this.progressUpdated -= value; }
        }

        /// <summary>
        /// Wraps the percentage in ProgressEventArgs without any range check.
        /// </summary>
        protected void OnProgressUpdated(int progressPercent)
        {
            this.progressUpdated.Raise(this, new ProgressEventArgs(progressPercent));
        }

        public event EventHandler<EventArgs> StatusUpdated
        {
            add { this.statusUpdated += value; }
            remove { this.statusUpdated -= value; }
        }

        public void Cancel()
        {
            this.CancelInternal();
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Any exception returned in failure response.")]
        public void Run()
        {
            try
            {
                // Subscribed first, so any Updated notification caused by the start message below
                // is forwarded to StatusUpdated listeners too.
                this.RootMessageNode.Updated += this.OnActivityStatusUpdated;
                this.RootMessageNode.Add(string.Format(
                    CultureInfo.CurrentCulture,
                    ActivityMessages.ActivityBase_ActivityStarting,
                    this.Title),
                    StatusMessageType.CompleteProgress);

                // Captured on the calling thread so that a Cancel issued from another thread can
                // abort the work running here.
                this.executingThread = Thread.CurrentThread;
                this.RunProcessInternal();

                // The completion message depends on the root node's type after the work. A root
                // left at Warning yields the completed-with-warnings message, and Error yields the
                // in-error message. Any other type yields the plain completed summary.
                switch (this.RootMessageNode.MessageType)
                {
                    case StatusMessageType.Warning: this.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityBase_ActivityCompletedWithWarnings, this.Title), StatusMessageType.Warning); break;
                    case StatusMessageType.Error: this.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityBase_ActivityCompletedInError, this.Title), StatusMessageType.Error); break;
                    default: this.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityBase_ActivityCompleted, this.Title), StatusMessageType.InformationSummary); break;
                }
            }
            finally
            {
                // Runs even when RunProcessInternal throws, but with no catch block the exception
                // still propagates to the caller.
                this.RootMessageNode.Updated -= this.OnActivityStatusUpdated;
            }
        }

        /// <summary>
        /// Copies the server and database names into ActivityMetadata under ServerName and
        /// DatabaseName. For example, "Data Source=srv1;Initial Catalog=db1" stores ServerName=srv1
        /// and DatabaseName=db1. If several server keywords appear, the last one enumerated wins. A
        /// malformed string makes the builder throw one of the caught exceptions, leaving the
        /// metadata unchanged.
        /// </summary>
        protected void SetConnectionStringMetadata(string connectionString)
        {
            try
            {
                var connBuilder = new DbConnectionStringBuilder() { ConnectionString = connectionString };
                // Skipping null values keeps the ToString calls below from running on null.
                foreach (var item in connBuilder.OfType<KeyValuePair<string, object>>().Where(pair => pair.Value != null))
                {
                    if (string.Equals(item.Key, DATA_SOURCE, StringComparison.OrdinalIgnoreCase)
                        || string.Equals(item.Key, ADDR, StringComparison.OrdinalIgnoreCase)
                        || string.Equals(item.Key, ADDRESS, StringComparison.OrdinalIgnoreCase)
                        || string.Equals(item.Key, NETWORK_ADDRESS, StringComparison.OrdinalIgnoreCase)
                        || string.Equals(item.Key, SERVER, StringComparison.OrdinalIgnoreCase))
                    {
                        this.ActivityMetadata[SERVER_NAME_KEY] = item.Value.ToString();
                    }
                    else if (string.Equals(item.Key, INITIAL_CATALOG, StringComparison.OrdinalIgnoreCase)
                        || string.Equals(item.Key, DATABASE_NAME, StringComparison.OrdinalIgnoreCase))
                    {
                        this.ActivityMetadata[DATABASE_NAME_KEY] = item.Value.ToString();
                    }
                }
            }
            catch (FormatException) { }
            catch (ArgumentException) { }
            catch (KeyNotFoundException) { }
        }

        #endregion

        #region Helper

        /// <summary>
        /// Re-raises the root node's update as this activity's StatusUpdated event, with the
        /// activity itself as sender.
        /// </summary>
        void OnActivityStatusUpdated(object sender, EventArgs e)
        {
            this.statusUpdated.Raise(this);
        }

        #endregion

        #region Public Constants

        /// <summary>
        /// Public aliases let callers read ActivityMetadata entries without repeating the key
        /// strings.
        /// </summary>
        public const string DatabaseNameKey = DATABASE_NAME_KEY;
        public const string NameKey = NAME_KEY;
        public const string ServerNameKey = SERVER_NAME_KEY;

        #endregion
    }
}
