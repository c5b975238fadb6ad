using GarbeNix.UI.Activities;
using System;

namespace ActivityLogs
{
    /// <summary>
    /// Describes an event argument that provides a reference to an activity state.
    /// </summary>
    internal class ActivityStateEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStateEventArgs"/> class.
        /// </summary>
        /// <param name="activityState">Informaiton about the activity state.</param>
        /// <exception cref="System.ArgumentNullException">activityState</exception>
        public ActivityStateEventArgs(ActivityState activityState)
        {
            // The event always carries a non-null state, so handlers need not check it.
            if (activityState == null)
            {
                throw new ArgumentNullException("activityState");
            }

            this.ActivityState = activityState;
        }

        /// <summary>
        /// Gets the ActivityState property which references the state.
        /// </summary>
        public ActivityState ActivityState { get;  private set; }
    }
}
