/*
 * Event data carrying the ActivityState of a found activity log; the constructor rejects null, so
 * handlers always receive a state.
 */
using System;

namespace GarbeNix.UI.Activities
{
    internal class ActivityLogFoundEventArgs : EventArgs
    {
        public ActivityLogFoundEventArgs(ActivityState activityState)
        {
            if (activityState == null) { throw new ArgumentNullException("activityState"); }

            ActivityState = activityState;
        }

        public ActivityState ActivityState { get; private set; }
    }
}
