/*
 * Base event carrying one activity. The null check means every derived event's Activity is
 * non-null, and the private setter fixes it after construction.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;
    using GarbeNix.UI.Activities;

    public class ActivityEvent
    {
        #region CONSTRUCTORS

        public ActivityEvent(IActivity activity)
        {
            if (activity == null)
            {
                throw new ArgumentNullException("activity");
            }

            Activity = activity;
        }
        #endregion

        #region PROPERTIES

        public IActivity Activity { get; private set; }

        #endregion
    }
}
