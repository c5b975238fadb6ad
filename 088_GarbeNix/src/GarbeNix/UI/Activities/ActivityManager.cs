/*
 * Keeps a live list of ActivityState records for background activities and publishes their changes
 * through GlobalEventRouter. The constructor subscribes handlers for started, progress, status and
 * finished events. When no ActivityCallbackEvent listener exists yet, it also takes on running
 * activities: the static Start posts a callback, StartActivity gives each activity its own thread,
 * and RunActivity turns the activity's own events into global ones. Start and finish publish a
 * snapshot of all states at once, while progress and status changes are queued in a set and
 * flushed by a one-second timer.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Threading;
using log4net;
using ActivityLogs;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Events;
using GarbeNix.UI.Events.Global;

namespace GarbeNix.UI.Activities {
    public class ActivityManager : IDisposable {
        private static readonly ILog log = LogManager.GetLogger("ActivityManager");
        /// <summary>
        /// Static, so it is shared by every instance; it guards activityStates, which event
        /// handlers read and write from whatever thread posts the event.
        /// </summary>
        private static readonly object lockObject = new object();
        private readonly Action<ActivityFinished> finishedHandler;
        private readonly Action<ActivityStartedEvent> startHandler;
        private readonly Action<ActivityProgressEvent> progressUpdatedHandler;
        private readonly Action<ActivityStatusMessageEvent> statusUpdatedHandler;
        private readonly Action<ActivityCallbackEvent> runActivityHandler;
        private readonly List<ActivityState> activityStates = new List<ActivityState>();
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields", Justification = "Used")]
        private readonly Timer timer;
        /// <summary>
        /// A set, so several updates to the same state within one timer tick produce a single
        /// ActivityStateUpdated.
        /// </summary>
        private readonly HashSet<ActivityState> stateToProcess = new HashSet<ActivityState>();
        private readonly object stateToProcessLock = new object();
        private bool disposed;
        private Action<ActivityLog> recordActivityLog;

        public ActivityManager() {
            this.RecordActivityLog = ActivityLogStore.RecordActivityLog;
            // Due time 0 and period 1000 ms: the first flush runs right away, then once a second
            // on a thread-pool thread.
            this.timer = new Timer(this.TimerTriggered, null, 0, 1000);
            // Only a manager created while no callback listener is registered becomes the runner;
            // later instances still track states but do not start activities.
            if (!GlobalEventRouter.HasListeners<ActivityCallbackEvent>()) {
                this.runActivityHandler = x => this.StartActivity(x.Activity, x.OnComplete);
                GlobalEventRouter.SubscribeTo(this.runActivityHandler);
            }
            this.startHandler = this.ActivityStarted;
            this.progressUpdatedHandler = this.ActivityProgressUpdated;
            this.statusUpdatedHandler = this.ActivityStatusUpdated;
            this.finishedHandler = this.ActivityFinished;
            GlobalEventRouter.SubscribeTo(this.startHandler);
            GlobalEventRouter.SubscribeTo(this.progressUpdatedHandler);
            GlobalEventRouter.SubscribeTo(this.statusUpdatedHandler);
            GlobalEventRouter.SubscribeTo(this.finishedHandler);

        }

        ~ActivityManager() {
            this.Dispose( false );
        }

        /// <summary>
        /// Defaults to ActivityLogStore.RecordActivityLog; RunActivity calls it once per finished
        /// run, so the delegate can be swapped for another recorder.
        /// </summary>
        internal Action<ActivityLog> RecordActivityLog { get { return this.recordActivityLog; } set { this.recordActivityLog = value; } }

        public static void SetLogDirectory( string path ) {
            ActivityLogStore.SetLogDirectory( path );
        }

        public static void Start( IActivity activity ) {
            Start( activity, null );
        }

        /// <summary>
        /// Starts the given activity.
        /// </summary>
        /// <param name="activity">The activity.</param>
        public static void Start( IActivity activity, Action<IActivity> onComplete ) {
            // Fails fast when no manager has registered as runner, since the posted callback would
            // otherwise have no listener.
            if ( !GlobalEventRouter.HasListeners<ActivityCallbackEvent>() ) {
                throw new InvalidOperationException( "No activity manager is instantiated to run the activity." );
            }
            GlobalEventRouter.PostEvent( new ActivityCallbackEvent( activity, onComplete ) );
        }

        public void Dispose() {
            this.Dispose( true );
            GC.SuppressFinalize( this );
        }

        /// <summary>
        /// The flag makes repeated calls do nothing; only the managed path releases the timer.
        /// </summary>
        protected virtual void Dispose( bool disposing ) {
            if ( !this.disposed ) {
                if ( disposing ) {
                    this.timer.Dispose();
                }
                this.disposed = true;
            }
        }

        private void ActivityFinished( ActivityFinished activityFinished ) {
            ActivityState state;
            lock ( lockObject ) {
                // Matches by the Activity reference; a finished event for an activity never
                // started here is ignored.
                state = this.activityStates.FirstOrDefault( x => x.Activity == activityFinished.Activity );
            }
            if ( state != null ) {
                state.RecordEnd( activityFinished.EndDateTimeUtc );
                state.LastStatusMessage = activityFinished.Activity.LastStatusMessage;
                // Completion is published at once rather than waiting for the timer flush.
                this.PostActivityStatesUpdated();
                GlobalEventRouter.PostEvent( new ActivityStateActivityFinished( state ) );
            }
        }

        private void ActivityProgressUpdated( ActivityProgressEvent activityProgressUpdated ) {
            ActivityState state;
            lock ( lockObject ) {
                state = this.activityStates.FirstOrDefault( x => x.Activity == activityProgressUpdated.Activity );
            }
            if ( state != null ) {
                // Progress is only queued; observers see it on the next timer tick, at most about
                // a second later.
                state.Progress = activityProgressUpdated.Progress;
                lock ( this.stateToProcessLock ) {
                    this.stateToProcess.Add( state );
                }
            }
        }


        private void ActivityStarted( ActivityStartedEvent activityStarted ) {
            var activityState = new ActivityState( activityStarted.Activity );
            activityState.RecordStart( activityStarted.StartDateTimeUtc );
            lock ( lockObject ) {
                this.activityStates.Add( activityState );
            }
            this.PostActivityStatesUpdated();
            GlobalEventRouter.PostEvent( new ActivityStateCreated( activityState ) );
            GlobalEventRouter.PostEvent( new ActivityStateMonitorRequested( activityState ) );
        }

        private void ActivityStatusUpdated( ActivityStatusMessageEvent activityStatusUpdated ) {
            ActivityState state;
            lock (lockObject) {
                state = this.activityStates.FirstOrDefault(x => x.Activity == activityStatusUpdated.Activity);
            }
            if ( state != null ) {
                state.LastStatusMessage = activityStatusUpdated.StatusMessage;
                state.Status = activityStatusUpdated.Status;
                lock ( this.stateToProcessLock ) {
                    this.stateToProcess.Add( state );
                }
            }
            // Logging happens even when no matching state exists, so status text from untracked
            // activities still reaches the log.
            switch ( activityStatusUpdated.Status ) {
                case StatusMessageType.Warning:
                    log.Warn( activityStatusUpdated.StatusMessage );
                    break;
                case StatusMessageType.Error:
                    log.Error( activityStatusUpdated.StatusMessage );
                    break;
                default:
                    log.Info( activityStatusUpdated.StatusMessage );
                    break;
            }
        }

        private void PostActivityStatesUpdated() {
            List<ActivityState> activityStatesLocal;
            lock (lockObject) {
                // Copied under the lock so the posted event holds a snapshot that later Add calls
                // cannot change.
                activityStatesLocal = new List<ActivityState>( this.activityStates );
            }
            GlobalEventRouter.PostEvent( new ActivityStatesEvent( activityStatesLocal ) );
        }

        [SuppressMessage( "Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to catch unforseen exceptions." )]
        private void RunActivity( IActivity activity, Action<IActivity> onComplete ) {
            // Captured by the StatusUpdated closure and incremented per status event, so an
            // activity's messages carry sequence numbers 0, 1, 2 and so on in the order they were
            // raised.
            long activityStatusMessageSequence = 0;
            activity.ProgressUpdated += ( sender, args ) => GlobalEventRouter.PostEvent( new ActivityProgressEvent( activity, args.PercentComplete ) );
            // Uses the root message node's type as the status, falling back to Information when
            // the activity has no root node.
            activity.StatusUpdated += ( sender, args ) => GlobalEventRouter.PostEvent(new ActivityStatusMessageEvent( activity, activity.LastStatusMessage, activity.RootMessageNode != null ? activity.RootMessageNode.MessageType : StatusMessageType.Information, activityStatusMessageSequence++ ) );
            var startDateTime = DateTime.UtcNow;
            // Posted before Run, so the started event precedes any progress or status event the
            // activity raises.
            GlobalEventRouter.PostEvent( new ActivityStartedEvent( activity, startDateTime ) );
            try {
                activity.Run();
            }
            catch ( ThreadAbortException ) {
                // An aborted thread is recorded as a Critical root message instead of propagating.
                activity.AddRootMessage( ActivityMessages.ActivityManager_ActivityWasAborted, StatusMessageType.Critical );
            }
            catch ( Exception ex ) {
                // Any other exception is not rethrown; it becomes an Error root message with the
                // exception attached, so the thread ends normally.
                activity.AddRootMessage( string.Format( CultureInfo.CurrentCulture, ActivityMessages.ActivityManager_ActivityFailed, ex.Message ), StatusMessageType.Error ).Add( ex );
            }
            finally {
                // The finally block runs on success, abort or failure alike: the finished event,
                // the activity log entry and the onComplete callback always follow the run, in
                // that order.
                DateTime endDateTime = DateTime.UtcNow;
                GlobalEventRouter.PostEvent( new ActivityFinished( activity, endDateTime ) );
                RecordActivityLog( new ActivityLog( startDateTime, endDateTime, activity.Title, activity.RootMessageNode ) );
                onComplete.Raise( activity );
            }
        }

        private void StartActivity(IActivity activity, Action<IActivity> onComplete)
        {
            // A dedicated thread per activity, so a long Run never occupies the caller or the
            // event router.
            var t = new Thread(_ => RunActivity(activity, onComplete));
            t.Start();
        }

        private void TimerTriggered( object state ) {
            List<ActivityState> localStateToProcess;
            lock ( this.stateToProcessLock ) {
                // The set is copied and cleared under its lock, so handlers can queue new updates
                // while this tick posts events.
                localStateToProcess = new List<ActivityState>( this.stateToProcess );
                this.stateToProcess.Clear();
            }
            // One full snapshot is posted per tick only when something changed, followed by an
            // ActivityStateUpdated for each changed state.
            if (localStateToProcess.Any())
            {
                this.PostActivityStatesUpdated();
            }
            localStateToProcess.Each(x => GlobalEventRouter.PostEvent(new ActivityStateUpdated(x)));
        }
    }
}
