/*
 * Carries an activity together with an optional completion callback. The one-argument constructor
 * passes a null callback to the other constructor, so readers must check OnComplete for null
 * before invoking it.
 */
namespace ActivityLogs
{
    using System;
    using GarbeNix.UI.Activities;
    using GarbeNix.UI.Events.Global;

    internal class ActivityCallbackEvent : ActivityEvent
    {
        private Action<IActivity> _onComplete;

        #region CONSTRUCTORS

        public ActivityCallbackEvent(IActivity activity)
            : this(activity, null)
        {
        }

        public ActivityCallbackEvent(IActivity activity, Action<IActivity> onComplete)
            : base(activity)
        {
            OnComplete = onComplete;
        }
        #endregion

        #region PROPERTIES

        public Action<IActivity> OnComplete
        {
            get { return _onComplete; }
            // The setter is private, so the callback is fixed once the constructor sets it.
            private set { _onComplete = value; }
        }

        #endregion
    }
}
