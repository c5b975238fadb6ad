/*
 * Pairs an activity with an integer progress value; the base constructor rejects a null activity,
 * and the progress value is stored with no range check.
 */
namespace ActivityLogs
{
    using GarbeNix.UI.Activities;
    using GarbeNix.UI.Events.Global;

    internal class ActivityProgressEvent : ActivityEvent
    {
        #region CONSTRUCTORS

        public ActivityProgressEvent(IActivity activity, int progress)
            : base(activity)
        {
            Progress = progress;
        }

        #endregion

        #region PROPERTIES

        public int Progress { get; private set; }

        #endregion
    }
}
