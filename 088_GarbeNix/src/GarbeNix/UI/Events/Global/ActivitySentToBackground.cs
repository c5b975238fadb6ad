/*
 * Holds an activity but does not derive from ActivityEvent and has no null check, so Activity may
 * be null.
 */
namespace GarbeNix.UI.Events.Global
{
    using GarbeNix.UI.Activities;

    public class ActivitySentToBackground
    {
        #region CONSTRUCTORS

        public ActivitySentToBackground(IActivity activity)
        {
            Activity = activity;
        }

        #endregion

        #region PROPERTIES

        public IActivity Activity { get; private set; }

        #endregion
    }
}
