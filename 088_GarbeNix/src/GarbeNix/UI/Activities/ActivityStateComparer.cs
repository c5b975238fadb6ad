using System;
using System.Collections.Generic;

namespace GarbeNix.UI.Activities
{
    /// <summary>
    /// Defines an <see cref="ActivityState"/> comparer of any task.
    /// </summary>
    /// <seealso cref="IComparer{ActivityState}"/>
    internal class ActivityStateComparer : IComparer<ActivityState>
    {
        #region IComparer<ActivityState> Members

        /// <summary>Compares the two specified activity states.</summary>
        /// <param name="x">The left <see cref="ActivityState"/>.</param>
        /// <param name="y">The right <see cref="ActivityState"/>.</param>
        /// <returns>A signed number indicating the relative values of <paramref name="x"/> and <paramref name="y"/>.</returns>
        public int Compare(ActivityState x, ActivityState y)
        {
            // Nulls sort after every non-null state, and two nulls compare equal.
            if (y == null) return x == null ? 0 : -1;
            if (x == null) return 1;

            // Running activities always come before finished ones.
            if (x.IsRunning && !y.IsRunning) return -1;
            if (y.IsRunning && !x.IsRunning) return 1;

            // Running activities are ordered by start time because they have no end time yet;
            // finished ones are ordered by end time.
            var xdate = x.IsRunning ? x.StartDateTimeUtc : x.EndDateTimeUtc;
            var ydate = y.IsRunning ? y.StartDateTimeUtc : y.EndDateTimeUtc;

            // The arguments are reversed so the ordering is newest first.
            return ydate.CompareTo(xdate);
        }

        #endregion
    }
}
