#region using

using System;

#endregion using

namespace GarbeNix.LegiTest.Contracts.Generation
{
    [Flags]
    public enum TestElementType
    {
        Invalid = 0,
        Test,
        Step,
        /// <summary>
        /// A distinct bit, not shared with Test or Step.
        /// </summary>
        Data = 4
    }
}
