namespace GarbeNix.UI.Activities
{
    using System;
    using ActivityLogs;
    using Common.Messages;

    /// <summary>
    /// Activity state.
    /// </summary>
    public class ActivityState
    {
        /// <summary>
        /// Synronisation object.
        /// </summary>
        private readonly object _syncRoot = new object();

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityState"/> class.
        /// </summary>
        /// <param name="activityLog">The activity log.</param>
        internal ActivityState(ActivityLog activityLog)
        {
            // A log-based state describes an activity that has already ended. It has no live
            // activity, cannot be cancelled, shows no progress and is marked finished from the
            // start.
            if (activityLog == null)
            {
                throw new ArgumentNullException("activityLog");
            }

            lock (_syncRoot)
            {
                Activity = null;
                ActivityId = Guid.Empty;
                Title = activityLog.ActivityTitle;
                RootMessageNode = activityLog.RootMessageNode;

                Key = Guid.NewGuid();
                CanCancel = false;
                IsRunning = false;
                IsFinished = true;
                ShowsProgress = false;
                // A log with no messages gets the None status.
                Status = 
                    activityLog.RootMessageNode != null ? activityLog.RootMessageNode.MessageType : StatusMessageType.None;
                StartDateTimeUtc = activityLog.StartDateTimeUtc;
                EndDateTimeUtc = activityLog.EndDateTimeUtc;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityState"/> class.
        /// </summary>
        /// <param name="activity">The activity.</param>
        internal ActivityState(IActivity activity)
        {
            if (activity == null)
            {
                throw new ArgumentNullException("activity");
            }

            // Taking the lock in the constructor makes these initial values visible to other
            // threads that later take the same lock.
            lock (_syncRoot)
            {
                // A live activity starts neither running nor finished. RecordStart and RecordEnd
                // move it through those states.
                Activity = activity;
                ActivityId = activity.ActivityId;
                Title = activity.Title;
                RootMessageNode = activity.RootMessageNode;

                Key = Guid.NewGuid();
                CanCancel = activity.CanCancel;
                ShouldAutoClose = activity.ShouldAutoClose;
                ShowsProgress = activity.ShowsProgress;
                // A live activity reports Info until something else assigns a different Status.
                Status = StatusMessageType.Info;
            }
        }

        /// <summary>
        /// Gets the activity (if available).
        /// </summary>
        /// <value>The activity.</value>
        /// <remarks>
        /// If the ActivityState was constructed with an <see cref="ActivityLog"/> rather than an <see cref="IActivity"/>
        /// then this property will return null as the activity has already finished.
        /// </remarks>
        public IActivity Activity { get; private set; }

        /// <summary>
        /// Gets the activity id.
        /// </summary>
        /// <value>The activity id.</value>
        public Guid ActivityId { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this ActivityState can be cancelled.
        /// </summary>
        /// <value><c>true</c> if this instance can cancel; otherwise, <c>false</c>.</value>
        public bool CanCancel { get; private set; }

        /// <summary>
        /// Gets the end date time.
        /// </summary>
        /// <value>The end date time.</value>
        public DateTime EndDateTimeUtc { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance is finished.
        /// </summary>
        /// <value><c>true</c> if this instance is finished; otherwise, <c>false</c>.</value>
        public bool IsFinished { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance is running.
        /// </summary>
        /// <value><c>true</c> if this instance is running; otherwise, <c>false</c>.</value>
        public bool IsRunning { get; private set; }

        /// <summary>
        /// Gets the unique state key of the activity state.
        /// </summary>
        /// <value>The key.</value>
        public Guid Key { get; private set; }

        /// <summary>
        /// Gets or sets the last status message.
        /// </summary>
        /// <value>The last status message.</value>
        public string LastStatusMessage { get; set; }

        /// <summary>
        /// Gets or sets the progress.
        /// </summary>
        /// <value>The progress.</value>
        public int Progress { get; set; }

        /// <summary>
        /// Gets or sets the root message node.
        /// </summary>
        /// <value>The root message node.</value>
        public ActivityMessageNode RootMessageNode { get; private set; }

        /// <summary>
        /// Gets a value indicating whether ActivityMonitor instances subscribing to this ActivityState should
        /// auto-close when the child underlying Activity fires its <see cref="IActivity.ActivityFinished"/>.
        /// </summary>
        /// <value><c>true</c> to automatically close any of its associated <see cref="ActivityMonitor"/> instances; otherwise, <c>false</c>.</value>
        public bool ShouldAutoClose { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [shows progress].
        /// </summary>
        /// <value><c>true</c> if [shows progress]; otherwise, <c>false</c>.</value>
        public bool ShowsProgress { get; private set; }

        /// <summary>
        /// Gets the start date time.
        /// </summary>
        /// <value>The start date time.</value>
        public DateTime StartDateTimeUtc { get; private set; }

        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        /// <value>The status.</value>
        public StatusMessageType Status { get; set; }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title.</value>
        public string Title { get; private set; }

        /// <summary>
        /// Cancels the activity.
        /// </summary>
        /// <returns><c>true</c> if the activity was running and cancelled, <c>false</c> otherwise.</returns>
        public bool CancelActivity()
        {
            lock (_syncRoot)
            {
                // All three conditions must hold. Activity is cleared by RecordEnd and is null for
                // log-based states, so a finished activity is never cancelled.
                if (IsRunning && CanCancel && (Activity != null))
                {
                    // Cancel is called while the lock is held. If Cancel leads back into RecordEnd
                    // on another thread, that thread waits until Cancel returns.
                    Activity.Cancel();
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Records the end of the activity.
        /// </summary>
        /// <param name="endDateTimeUtc">The end date time.</param>
        public void RecordEnd(DateTime endDateTimeUtc)
        {
            lock (_syncRoot)
            {
                EndDateTimeUtc = endDateTimeUtc;
                IsRunning = false;
                CanCancel = false;
                IsFinished = true;
                // Releases the activity reference once it ends. After this, CancelActivity always
                // returns false.
                Activity = null;
            }
        }

        /// <summary>
        /// Records the start of the activity.
        /// </summary>
        /// <param name="startDateTimeUtc">The start date time.</param>
        public void RecordStart(DateTime startDateTimeUtc)
        {
            lock (_syncRoot)
            {
                StartDateTimeUtc = startDateTimeUtc;
                IsRunning = true;
            }
        }
    }
}
