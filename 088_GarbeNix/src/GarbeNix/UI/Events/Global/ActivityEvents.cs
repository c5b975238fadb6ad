/*
 * Message types describing an activity's lifecycle: a start request with an optional completion
 * callback, the start time, progress and status updates, and a bulk list of activity states. Each
 * keeps its constructor arguments in properties whose private setters are written only by the
 * constructors.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;

namespace GarbeNix.UI.Events.Global
{
    internal class ActivityProgressUpdated : ActivityEvent
    {
        public ActivityProgressUpdated(IActivity activity, int progress)
            : base(activity)
        {
            // The value is stored as given; no range is enforced here.
            Progress = progress;
        }

        public int Progress { get; private set; }
    }

    internal class ActivityStarted : ActivityEvent
    {
        public ActivityStarted(IActivity activity, DateTime startDateTimeUtc)
            : base(activity)
        {
            StartDateTimeUtc = startDateTimeUtc;
        }

        public DateTime StartDateTimeUtc { get; private set; }
    }

    internal class ActivityStartRequested : ActivityEvent
    {
        public Action<IActivity> OnComplete { get; private set; }

        /// <summary>
        /// Without a callback, OnComplete is null, so readers must check it before invoking it.
        /// </summary>
        public ActivityStartRequested(IActivity activity) : this(activity, null) { }

        public ActivityStartRequested(IActivity activity, Action<IActivity> onComplete) : base(activity)
        {
            OnComplete = onComplete;
        }
    }

    /// <summary>
    /// Unlike the others, it does not derive from ActivityEvent and carries no single activity;
    /// only the list itself is checked for null.
    /// </summary>
    internal class ActivityStatesUpdated
    {
        public ActivityStatesUpdated(IList<ActivityState> states)
        {
            if (states == null) { throw new ArgumentNullException("states"); }

            States = states;
        }

        public IList<ActivityState> States { get; private set; }
    }

    internal class ActivityStatusUpdated : ActivityEvent
    {
        public ActivityStatusUpdated(IActivity activity, string statusMessage, StatusMessageType status, long sequenceNumber)
            : base(activity)
        {
            Status = status;
            SequenceNumber = sequenceNumber;
            StatusMessage = statusMessage;
        }

        public string StatusMessage { get; private set; }

        public StatusMessageType Status { get; private set; }

        public long SequenceNumber { get; private set; }
    }
}
