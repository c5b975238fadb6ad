/*
 * Adds no members to ActivityStateEvent; only its type distinguishes it, and a null state throws
 * in the base.
 */
namespace GarbeNix.UI.Events.Global
{
    using GarbeNix.UI.Activities;

    public class ActivityStateMonitorRequested : ActivityStateEvent
    {
        #region CONSTRUCTORS

        public ActivityStateMonitorRequested(ActivityState activityState) : base(activityState) { }

        #endregion
    }
}
