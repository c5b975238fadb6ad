/*
 * Base for events about an ActivityState. The null check means ActivityState is always set, the
 * private setter fixes it, and the subtypes here add no data of their own.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;
    using GarbeNix.UI.Activities;

    public class ActivityStateEvent 
    {
        #region CONSTRUCTORS

        public ActivityStateEvent(ActivityState activityState)
        {
            if (activityState == null)
            {
                throw new ArgumentNullException("activityState");
            }

            ActivityState = activityState;
        }
        #endregion

        #region PROPERTIES

        public ActivityState ActivityState { get; private set; }

        #endregion
    }
}
