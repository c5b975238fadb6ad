using System;
using System.Collections.Generic;
using GarbeNix.UI.Activities;

namespace ActivityLogs
{
    /// <summary>
    /// This is a sorter to keep the running activities on top, 
    /// then the rest of the activities to be sorted in decreasing order of end time.
    /// </summary>
    internal class ActivityStateComparer : IComparer<ActivityState>
    {
        public int Compare(ActivityState x, ActivityState y)
        {
            // Null entries sort after any non-null entry, and two nulls compare equal.
            if (y == null)
            { 
                return x == null ? 0 : -1; 
            }
            else if (x == null)
            {
                return 1;
            }

            // A running activity always precedes a finished one, whatever its dates.
            if (x.IsRunning && !y.IsRunning)
            {
                return -1;
            }
            else if (y.IsRunning && !x.IsRunning)
            {
                return 1;
            }

            // Both running: later start sorts first. Both finished: later end sorts first.
            // Arguments are swapped to get descending order.
            return x.IsRunning ? y.StartDateTimeUtc.CompareTo(x.StartDateTimeUtc) : y.EndDateTimeUtc.CompareTo(x.EndDateTimeUtc);
        }
    }
}
