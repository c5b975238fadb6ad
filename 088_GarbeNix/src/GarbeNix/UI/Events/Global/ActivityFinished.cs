/*
 * Adds an end time to an activity event. The base rejects a null activity, and the time is stored
 * as passed, with no conversion to UTC.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;
    using GarbeNix.UI.Activities;

    public class ActivityFinished : ActivityEvent
    {
        #region CONSTRUCTORS

        public ActivityFinished(IActivity activity, DateTime endDateTimeUtc)
            : base(activity)
        {
            EndDateTimeUtc = endDateTimeUtc;
        }

        #endregion

        #region PROPERTIES

        public DateTime EndDateTimeUtc { get; private set; }

        #endregion
    }
}
