/*
 * Adds no members to ActivityStateEvent, so only the type sets it apart; a null state throws in
 * the base constructor.
 */
namespace GarbeNix.UI.Events.Global
{
    using GarbeNix.UI.Activities;

    public class ActivityStateActivityFinished : ActivityStateEvent
    {
        #region CONSTRUCTORS

        public ActivityStateActivityFinished(ActivityState activityState)
            : base(activityState)
        {
        }

        #endregion
    }
}
