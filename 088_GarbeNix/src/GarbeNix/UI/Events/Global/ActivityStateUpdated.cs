/*
 * Adds no members to ActivityStateEvent; only its type distinguishes it, and a null state throws
 * in the base.
 */
namespace GarbeNix.UI.Events.Global
{
    using GarbeNix.UI.Activities;

    public class ActivityStateUpdated : ActivityStateEvent
    {
        #region CONSTRUCTORS

        public ActivityStateUpdated(ActivityState activityState)
            : base(activityState)
        {
        }

        #endregion
    }
}
