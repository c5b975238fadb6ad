/*
 * Wraps a list of activity states. Unlike the other activity events, it has no activity of its own
 * and does not derive from ActivityEvent.
 */
namespace ActivityLogs
{
    using System;
    using System.Collections.Generic;
    using GarbeNix.UI.Activities;

    internal class ActivityStatesEvent
    {
        #region FIELDS
        private IList<ActivityState> _states;
        #endregion

        #region CONSTRUCTORS

        public ActivityStatesEvent(IList<ActivityState> states)
        {
            // A null list throws, so States is never null, though an empty list is accepted. The
            // reference is kept as given, not copied.
            if (states == null)
            {
                throw new ArgumentNullException("states");
            }

            States = states;
        }
        #endregion

        #region PROPERTIES

        public IList<ActivityState> States
        {
            get { return _states; }
            private set { _states = value; }
        }

        #endregion
    }
}
