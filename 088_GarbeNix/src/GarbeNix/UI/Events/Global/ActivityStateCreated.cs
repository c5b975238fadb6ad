/*
 * Adds no members to ActivityStateEvent; only its type distinguishes it, and a null state throws
 * in the base.
 */
namespace GarbeNix.UI.Events.Global
{
    using GarbeNix.UI.Activities;

    public class ActivityStateCreated : ActivityStateEvent
    {
        #region CONSTRUCTORS

        public ActivityStateCreated(ActivityState activityState)
            : base(activityState)
        {
        }

        #endregion
    }
}
