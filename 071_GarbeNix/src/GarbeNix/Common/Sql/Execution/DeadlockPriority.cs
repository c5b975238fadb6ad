using System;
using GarbeNix.Common.Sql.Attributes;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Values used to determine the level of deadlock sensitivity of this session.  <see cref="Low"/>: Exclude session from deadlock selection.
    /// Defaults to <see cref="DeadlockPriority.Normal"/>.
    /// </summary>
    [Serializable]
    public enum DeadlockPriority
    {
        /// <summary>
        /// Specifies the normal level of deadlock sensitivity.
        /// </summary>
        [Sql("NORMAL")] Normal,

        /// <summary>
        /// Indicates this session will be excluded from deadlock selection.
        /// </summary>
        [Sql("LOW")] Low
    }
}
