/*
 * Pairs an activity with a start time, stored exactly as passed; nothing converts it or checks its
 * Kind, so callers must supply a UTC value.
 */
namespace ActivityLogs
{
    using System;
    using GarbeNix.UI.Activities;
    using GarbeNix.UI.Events.Global;

    internal class ActivityStartedEvent : ActivityEvent
    {
        #region CONSTRUCTORS

        public ActivityStartedEvent(IActivity activity, DateTime startDateTimeUtc)
            : base(activity)
        {
            StartDateTimeUtc = startDateTimeUtc;
        }

        #endregion

        #region PROPERTIES

        public DateTime StartDateTimeUtc { get; private set; }

        #endregion
    }
}
