using System;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Defines the possible states of a group pair's content.
    /// </summary>
    [Flags]
    public enum ChildContentStates
    {
        /// <summary>
        /// Defines a group with no children.
        /// </summary>
        None = 0,

        /// <summary>
        /// Defines a group with some equal children.
        /// </summary>
        Equal = 1 << 0,

        /// <summary>
        /// Defines a group with some not equal children.
        /// </summary>
        NotEqual = 1 << 1,

        /// <summary>
        /// Defines a group with some left only children.
        /// </summary>
        LeftOnly = 1 << 2,

        /// <summary>
        /// Defines a group with some right only children.
        /// </summary>
        RightOnly = 1 << 3,

        /// <summary>
        /// Defines a group with all children types.
        /// </summary>
        All = Equal | NotEqual | LeftOnly | RightOnly
    }
}
